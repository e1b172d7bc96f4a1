Imports System.IO
Imports System.Reflection

'Check, download, install and cancel against the update site stand-in
Public Class UpdateTests

    ''' <summary>
    ''' Clicks check and waits a fixed second rather than for a condition, so the list must be
    ''' filled by then; returns the entries as text, one per group in the order program, languages,
    ''' explorer.
    ''' </summary>
    Private Shared Function Checked(ByVal f As Impxupdater.Form1) As String()
        f.Btn_check.PerformClick()
        Pump(1)
        Return f.CheckedListBox1.Items.Cast(Of Object).Select(Function(item) CStr(item)).ToArray()
    End Function

    <Fact>
    Public Sub StartFindsTheProductEndsItAndTakesTheCustomer()
        ' A copy of /bin/sleep named IMPXPLORER, told to run 30 s, stands for a running product;
        ' WaitForExit(5000) below is true only if opening the window ends it within 5 s.
        Dim sleeper As String = Path.Combine(Path.GetTempPath(), "IMPXPLORER")
        File.Copy("/bin/sleep", sleeper, True)
        Dim running As Process = Process.Start(sleeper, "30")
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            Assert.True(running.WaitForExit(5000))
            Assert.NotNull(f.PictureBox1.Image)
            Assert.NotNull(f.Icon)
            ' Site.Add defaults to EXPLORER/Belrilin, the folder read for the default customer;
            ' with only one explorer file added, the list still has a third entry.
            site.Add("explorer files/Diagrams/a.txt", 10)
            Assert.Equal("Number of explorer files to update: 1", Checked(f)(2))
            f.Close()
        End Using
        ' The Lite product with customer MG Fenbero gives a slate-grey window, reads
        ' EXPLITE/Fenbero and names its group explite.
        Using site As New Site(), f As Impxupdater.Form1 = Open("DEC eXPlorer Lite.exe", "MG Fenbero")
            Assert.Equal(Color.LightSlateGray, f.BackColor)
            site.Add("explite files/Diagrams/a.txt", 10, "EXPLITE/Fenbero")
            Assert.Equal("Number of explite files to update: 1", Checked(f)(2))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub StatusBarFollowsTheSite()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            ' Site has pointed the default proxy at its listener, whose answer to "/" counts as a
            ' connection.
            Pump(0.2)
            Assert.Equal("Connected", f.ToolStripStatusLabel2.Text)
            Assert.Equal(Color.Lime, f.ToolStripStatusLabel2.ForeColor)
            site.Stop()
            ' Once the listener stops, connection checks fail and the label is expected to turn
            ' red within 3 s.
            Pump(3, Function() f.ToolStripStatusLabel2.Text = "Disconnected")
            Assert.Equal("Disconnected", f.ToolStripStatusLabel2.Text)
            Assert.Equal(Color.Red, f.ToolStripStatusLabel2.ForeColor)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CheckCountsWhatIsMissingOrNewerInEachGroup()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            ' Worked count: the site's IMPXPLORER.exe is newer than the local one dated 2000 and
            ' notes.txt is absent here, so program files are 2; English.lng is missing from the
            ' program's languages folder, 1; old.txt is missing from Documents while new.txt is
            ' dated tomorrow there, 1.
            site.Add("IMPXPLORER.exe", 100)
            site.Add("notes.txt", 100)
            site.Add("languages/English.lng", 10)
            site.Add("explorer files/Sensors/old.txt", 10)
            site.Add("explorer files/Sensors/new.txt", 10)
            'present here and newer than the site's: not to update
            Place(Path.Combine(Documents, "explorer files/Sensors/new.txt"), 10, Now.AddDays(1))
            Dim items() As String = Checked(f)
            Assert.Equal({"Number of program files to update: 2", "Number of languages files to update: 1", "Number of explorer files to update: 1"}, items)
            Assert.True(f.Btn_download.Enabled)
            Assert.False(f.Btn_check.Enabled)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CheckWithNothingNewerSaysSo()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            site.Add("languages/English.lng", 10)
            ' The local copy in the program's languages folder is dated tomorrow, so the only site
            ' file is not newer and nothing is listed.
            Place(Path.Combine(ProgramFolder, "languages/English.lng"), 10, Now.AddDays(1))
            Checked(f)
            Assert.True(Said("There aren't available updates"))
            Assert.False(f.Btn_download.Enabled)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SizesShowInBytesKilobytesAndMegabytes()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            site.Add("notes.txt", 1000)
            site.Add("languages/English.lng", 2048)
            ' 1572864 is 1.5 × 1048576; the total 1000 + 2048 + 1572864 = 1575912 bytes is 1.503
            ' MB, shown as 1.5 MB, and Replace lets a comma decimal separator pass.
            site.Add("explorer files/big.dat", 1572864)
            Checked(f)
            Assert.Equal("1.5 MB", f.Lbl_bytes_tot.Text.Replace(",", "."))
            f.CheckedListBox1.SelectedIndex = 0
            ' Selecting an entry shows that group's size: 1000 stays in bytes, while 2048 / 1024
            ' gives 2 KB.
            Assert.Equal("1000 Bytes", f.Lbl_bytes.Text)
            f.CheckedListBox1.SelectedIndex = 1
            Assert.Equal("2 KB", f.Lbl_bytes.Text)
            f.CheckedListBox1.SetItemChecked(2, False)
            ' Unchecking the explorer group leaves 3048 bytes; 3048 / 1024 = 2.9765625, shown
            ' rounded to 2.98 KB.
            Assert.Equal("2.98 KB", f.Lbl_bytes_tot.Text.Replace(",", "."))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DownloadInstallsTheCheckedGroupsLogsAndRenamesShortcuts()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            site.Add("IMPXPLORER.exe", 100)
            site.Add("languages/English.lng", 10)
            site.Add("explorer files/Diagrams/a.txt", 10)
            Directory.CreateDirectory(Desktop)
            ' The existing shortcut already points at the program folder's IMPXPLORER.exe, so the
            ' download is expected to rename it rather than add a second one.
            Dim shortcut As IWshRuntimeLibrary.IWshShortcut = (New IWshRuntimeLibrary.WshShell()).CreateShortcut(Path.Combine(Desktop, "old.lnk"))
            shortcut.TargetPath = My.Application.Info.DirectoryPath & "\IMPXPLORER.exe"
            shortcut.Save()
            Checked(f)
            ' Unchecking entry 1, the languages group, keeps it from being installed, as the
            ' languages-folder assert below checks.
            f.CheckedListBox1.SetItemChecked(1, False)
            f.Btn_download.PerformClick()
            ' Pumps for up to 20 s, stopping as soon as the success box has been closed and
            ' recorded.
            Pump(20, Function() Said("Download and installation completed with success."))
            Assert.True(Said("Download and installation completed with success."))
            Assert.Equal(100, New FileInfo(Path.Combine(ProgramFolder, "IMPXPLORER.exe")).Length)
            Assert.False(Directory.Exists(Path.Combine(ProgramFolder, "languages")))
            Assert.True(File.Exists(Path.Combine(Documents, "explorer files/Diagrams/a.txt")))
            Assert.False(Directory.Exists(Path.Combine(ProgramFolder, "Temp")))
            ' Exactly one .htm log must appear in Updates, naming each installed file followed by
            ' <br>.
            Dim log As String = File.ReadAllText(Directory.GetFiles(Path.Combine(ProgramFolder, "Updates"), "*.htm").Single())
            Assert.Contains("IMPXPLORER.exe<br>", log)
            Assert.Contains("Diagrams/a.txt<br>", log)
            Assert.False(File.Exists(Path.Combine(Desktop, "old.lnk")))
            Assert.Single(Directory.GetFiles(Desktop, "IMPXPLORER*.lnk"))
            Assert.Equal(0, f.CheckedListBox1.Items.Count)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DownloadCreatesTheShortcutWhenThereIsNone()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            site.Add("IMPXPLORER.exe", 100)
            Directory.CreateDirectory(Desktop)
            Checked(f)
            f.Btn_download.PerformClick()
            Pump(20, Function() Said("Download and installation completed with success."))
            ' With no shortcut on the desktop, one is created; its target is read back from the
            ' saved file.
            Dim created As String = Directory.GetFiles(Desktop, "*.lnk").Single()
            Assert.Equal(My.Application.Info.DirectoryPath & "\IMPXPLORER.exe", New IWshRuntimeLibrary.WshShell().CreateShortcut(created).TargetPath)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DownloadThatFailsInstallsNothingAndSaysSo()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            site.Add("notes.txt", 10)
            site.Add("languages/English.lng", 10)
            Checked(f)
            'the site loses a listed file before it is downloaded
            File.Delete(Path.Combine(site.Root, "NewSite/UPDATE/EXPLORER/Belrilin/languages/English.lng"))
            f.Btn_download.PerformClick()
            ' Check coming back on marks the end of the attempt; notes.txt, which the site still
            ' has, must not be installed either.
            Pump(20, Function() f.Btn_check.Enabled)
            Assert.True(Said("The download failed"))
            Assert.False(Said("completed with success"))
            Assert.False(File.Exists(Path.Combine(ProgramFolder, "notes.txt")))
            Assert.False(Directory.Exists(Path.Combine(ProgramFolder, "languages")))
            Assert.False(Directory.Exists(Path.Combine(ProgramFolder, "Temp")))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownloadAndTheWindowStaysOpenUntilThen()
        Using site As New Site(), f As Impxupdater.Form1 = Open()
            ' 20,000,000 bytes keep the download running long enough for cancel to be clicked
            ' during it.
            site.Add("big.dat", 20000000)
            site.Add("notes.txt", 10)
            Checked(f)
            f.Btn_download.PerformClick()
            Assert.True(f.Btn_cancel.Enabled)
            ' Closing during a download is refused, so the window must stay undisposed.
            f.Close()
            Assert.False(f.IsDisposed)
            f.Btn_cancel.PerformClick()
            ' Cancelling resets the window: check back on, cancel off, list and total cleared,
            ' Temp removed; after that, Close disposes it.
            Pump(10, Function() f.Btn_check.Enabled)
            Assert.True(f.Btn_check.Enabled)
            Assert.False(f.Btn_cancel.Enabled)
            Assert.Equal(0, f.CheckedListBox1.Items.Count)
            Assert.Equal("", f.Lbl_bytes_tot.Text)
            Assert.False(Directory.Exists(Path.Combine(ProgramFolder, "Temp")))
            f.Close()
            Assert.True(f.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsTellWhatTheyDo()
        Using f As Impxupdater.Form1 = Open()
            ' OnMouseHover is protected, so it is invoked by reflection on each button before the
            ' tooltip texts are read.
            Dim hover As MethodInfo = GetType(Control).GetMethod("OnMouseHover", BindingFlags.Instance Or BindingFlags.NonPublic)
            For Each button As Button In {f.Btn_check, f.Btn_download, f.Btn_cancel}
                hover.Invoke(button, {EventArgs.Empty})
            Next
            Assert.Equal("Check for updates", f.ToolTip1.GetToolTip(f.Btn_check))
            Assert.Equal("Download updates", f.ToolTip1.GetToolTip(f.Btn_download))
            Assert.Equal("Cancel download", f.ToolTip1.GetToolTip(f.Btn_cancel))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OnlyNamesInsideTheTempFolderAreDownloaded()
        Using f As Impxupdater.Form1 = Open()
            ' Is_inside_folder is private and reached by reflection; a name counts as inside only
            ' if it resolves under Temp, so a .. that climbs out fails even after first
            ' descending, and an empty name fails too.
            Dim inside As MethodInfo = GetType(Impxupdater.Form1).GetMethod("Is_inside_folder", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim temp As String = ProgramFolder & "\Temp\"
            Assert.True(CBool(inside.Invoke(f, {temp, "languages/English.lng"})))
            Assert.False(CBool(inside.Invoke(f, {temp, "../Impxupdater.exe"})))
            Assert.False(CBool(inside.Invoke(f, {temp, "languages/../../x.txt"})))
            Assert.False(CBool(inside.Invoke(f, {temp, ""})))
            f.Close()
        End Using
    End Sub

End Class
