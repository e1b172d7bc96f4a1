'The window as the program opens it, with no update site reachable
Public Class FormTests

    <Fact>
    Public Sub WindowOpensWithButtonsAndStatusBar()
        ' Open puts an IMPXPLORER.exe dated 2000 beside the program and starts a 100 ms timer that
        ' closes every other form, keeping that form's string fields in Messages.
        Using f As Impxupdater.Form1 = Open()
            Pump(0.3)
            Assert.True(f.Btn_check.Visible And f.Btn_download.Visible And f.Btn_cancel.Visible)
            Assert.True(f.Btn_check.Enabled)
            Assert.False(f.Btn_download.Enabled Or f.Btn_cancel.Enabled)
            Assert.Equal("Status:", f.ToolStripStatusLabel1.Text)
            Assert.Equal("Disconnected", f.ToolStripStatusLabel2.Text)
            Assert.Equal(Color.Red, f.ToolStripStatusLabel2.ForeColor)
            Dim clock As String = f.ToolStripStatusLabel3.Text
            Assert.NotEqual("", clock)
            ' Pump stops as soon as the clock label differs from the copy taken just before, or
            ' after 3 s; a clock that never ticks fails the next assert.
            Pump(3, Function() f.ToolStripStatusLabel3.Text <> clock)
            Assert.NotEqual(clock, f.ToolStripStatusLabel3.Text)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCustomerWarnsAndCloses()
        ' No Using here: the window is expected to dispose itself once the unknown customer's
        ' warning has been closed.
        Dim f As Impxupdater.Form1 = Open(customer:="Nobody")
        Pump(2, Function() f.IsDisposed)
        Assert.True(Said("Unknown customer"))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub CheckWithoutConnectionSaysSo()
        Using f As Impxupdater.Form1 = Open()
            f.Btn_check.PerformClick()
            Assert.True(Said("Check if there is an available connection."))
            Assert.Equal(0, f.CheckedListBox1.Items.Count)
            f.Close()
        End Using
    End Sub

End Class
