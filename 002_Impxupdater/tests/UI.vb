Imports System.Reflection

'Closes the message boxes the program shows, keeping their texts, and pumps the form's events
Public Module UI

    Public ReadOnly Messages As New List(Of String)
    Private WithEvents closer As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs) Handles closer.Tick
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

    Public Sub SetCustomer(ByVal f As Impxupdater.Form1, ByVal versione As String)
        Dim app As Object = GetType(Impxupdater.Form1).GetField("VarApp", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
        app.versione = versione
    End Sub

End Module
