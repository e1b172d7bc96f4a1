'The window as the program opens it, with no update site reachable
Public Class FormTests

    <Fact>
    Public Sub WindowOpensWithButtonsAndStatusBar()
        Using f As New Impxupdater.Form1()
            f.Show()
            Pump(0.3)
            Assert.True(f.Btn_check.Visible And f.Btn_download.Visible And f.Btn_cancel.Visible)
            Assert.True(f.Btn_check.Enabled)
            Assert.False(f.Btn_download.Enabled Or f.Btn_cancel.Enabled)
            Assert.Equal("Status:", f.ToolStripStatusLabel1.Text)
            Assert.Equal("Disconnected", f.ToolStripStatusLabel2.Text)
            Assert.Equal(Color.Red, f.ToolStripStatusLabel2.ForeColor)
            Dim clock As String = f.ToolStripStatusLabel3.Text
            Assert.NotEqual("", clock)
            Pump(3, Function() f.ToolStripStatusLabel3.Text <> clock)
            Assert.NotEqual(clock, f.ToolStripStatusLabel3.Text)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCustomerWarnsAndCloses()
        Messages.Clear()
        Dim f As New Impxupdater.Form1()
        SetCustomer(f, "Nobody")
        f.Show()
        Pump(2, Function() f.IsDisposed)
        Assert.True(Said("Unknown customer"))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub CheckWithoutConnectionSaysSo()
        Messages.Clear()
        Using f As New Impxupdater.Form1()
            f.Show()
            f.Btn_check.PerformClick()
            Assert.True(Said("Check if there is an available connection."))
            Assert.Equal(0, f.CheckedListBox1.Items.Count)
            f.Close()
        End Using
    End Sub

End Class
