'Stand-in for the Windows Script Host COM library (IWshRuntimeLibrary), which can't be had here:
'a shortcut is saved to its path as a small text file of Name=Value lines, and read back from it.
Imports System.Collections.Generic
Imports System.IO

Namespace IWshRuntimeLibrary

    ''' <summary>
    ''' Only three properties and Save are declared, fewer than the Windows Script Host shortcut,
    ''' which also has Arguments, Description, WorkingDirectory, Hotkey and FullName.
    ''' </summary>
    Public Interface IWshShortcut
        Property TargetPath As String
        Property WindowStyle As Integer
        Property IconLocation As String
        Sub Save()
    End Interface

    Public Class WshShell

        ''' <summary>
        ''' Any path is accepted here, whereas the Windows Script Host raises an error unless the
        ''' name ends in .lnk or .url.
        ''' </summary>
        Public Function CreateShortcut(ByVal PathLink As String) As IWshShortcut
            Return New WshShortcut(PathLink)
        End Function

    End Class

    Friend Class WshShortcut
        Implements IWshShortcut

        Private ReadOnly full_name As String
        Private ReadOnly values As New Dictionary(Of String, String)

        Public Sub New(ByVal path As String)
            full_name = path
            If File.Exists(path) Then
                For Each line As String In File.ReadAllLines(path)
                    Dim pos As Integer = line.IndexOf("="c)
                    If pos > 0 Then values(line.Substring(0, pos)) = line.Substring(pos + 1)
                Next
            End If
        End Sub

        Private Property Item(ByVal name As String) As String
            Get
                Dim value As String = ""
                values.TryGetValue(name, value)
                Return value
            End Get
            Set(ByVal value As String)
                values(name) = value
            End Set
        End Property

        Public Property TargetPath As String Implements IWshShortcut.TargetPath
            Get
                Return Item("TargetPath")
            End Get
            Set(ByVal value As String)
                Item("TargetPath") = value
            End Set
        End Property

        Public Property WindowStyle As Integer Implements IWshShortcut.WindowStyle
            Get
                Return CInt(Val(Item("WindowStyle")))
            End Get
            Set(ByVal value As Integer)
                Item("WindowStyle") = value.ToString()
            End Set
        End Property

        Public Property IconLocation As String Implements IWshShortcut.IconLocation
            Get
                Return Item("IconLocation")
            End Get
            Set(ByVal value As String)
                Item("IconLocation") = value
            End Set
        End Property

        Public Sub Save() Implements IWshShortcut.Save
            Dim lines As New List(Of String)
            For Each pair As KeyValuePair(Of String, String) In values
                lines.Add(pair.Key & "=" & pair.Value)
            Next
            File.WriteAllLines(full_name, lines.ToArray())
        End Sub

    End Class

End Namespace
