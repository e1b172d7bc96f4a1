Imports System.IO
Imports System.Reflection

'What the tests share: the program as it is created, its message boxes, the update site stand-in and the folders around them
Public Module UI

    Public ReadOnly Messages As New List(Of String)
    Private closer As Timer

    'The program's folder, where it looks for the product, and Windows' folders from the run's environment (tests.runsettings)
    Public ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    Public ReadOnly Documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Public ReadOnly Desktop As String = Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

    'A new window as the program opens it, for the product placed beside it; message boxes get closed and kept
    Public Function Open(Optional ByVal product As String = "IMPXPLORER.exe", Optional ByVal customer As String = Nothing) As Impxupdater.Form1
        Messages.Clear()
        If closer IsNot Nothing Then closer.Dispose()
        closer = New Timer With {.Interval = 100}
        AddHandler closer.Tick, AddressOf CloseBoxes
        closer.Start()
        Directory.CreateDirectory(Documents)
        For Each exe As String In {"IMPXPLORER.exe", "DEC eXPlorer Lite.exe"}
            File.Delete(Path.Combine(ProgramFolder, exe))
        Next
        File.WriteAllText(Path.Combine(ProgramFolder, product), "product")
        File.SetLastWriteTime(Path.Combine(ProgramFolder, product), New Date(2000, 1, 1))
        Dim f As New Impxupdater.Form1()
        If customer IsNot Nothing Then
            Dim app As Object = GetType(Impxupdater.Form1).GetField("VarApp", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
            app.versione = customer
        End If
        f.Show()
        Return f
    End Function

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            If TypeOf f IsNot Impxupdater.Form1 Then
                For Each field As FieldInfo In f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                    If field.FieldType Is GetType(String) AndAlso field.GetValue(f) IsNot Nothing Then Messages.Add(CStr(field.GetValue(f)))
                Next
                f.Close()
                Exit For
            End If
        Next
    End Sub

    Public Sub Pump(ByVal seconds As Double, Optional ByVal until As Func(Of Boolean) = Nothing)
        Dim limit As Date = Now.AddSeconds(seconds)
        While Now < limit AndAlso (until Is Nothing OrElse Not until())
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Public Function Said(ByVal text As String) As Boolean
        Return Messages.Exists(Function(m) m.Contains(text))
    End Function

    'Writes a file (and its folders) with the given size and last write time
    Public Sub Place(ByVal file_path As String, ByVal size As Integer, ByVal written As Date)
        Directory.CreateDirectory(Path.GetDirectoryName(file_path))
        File.WriteAllBytes(file_path, New Byte(size - 1) {})
        File.SetLastWriteTime(file_path, written)
    End Sub

End Module

'The update site stand-in, serving a folder of the test's own through the default proxy
Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "impxupdater-site-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly listener As Net.Sockets.TcpListener

    Public Sub New()
        Directory.CreateDirectory(Root)
        listener = UpdateServer.Program.Listen(Root, 0)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://" & listener.LocalEndpoint.ToString())
    End Sub

    'A file of the customer's folder of a product's site folder
    Public Sub Add(ByVal name As String, ByVal size As Integer, Optional ByVal folder As String = "EXPLORER/Belrilin")
        Place(Path.Combine(Root, "NewSite/UPDATE/" & folder, name), size, Now)
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    'Stops the site and takes away what the program installed
    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        Net.WebRequest.DefaultWebProxy = Nothing
        Directory.Delete(Root, True)
        For Each name As String In {"notes.txt", "big.dat"}
            File.Delete(Path.Combine(ProgramFolder, name))
        Next
        For Each folder As String In {Path.Combine(ProgramFolder, "languages"), Path.Combine(ProgramFolder, "Updates"), Path.Combine(ProgramFolder, "Temp"), Path.Combine(Documents, "explorer files"), Desktop}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
    End Sub

End Class
