Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Net

Public Class Form1

    'Dichiarazioni di variabili
    Dim program_files_loc() As System.IO.FileInfo
    Dim languages_files_loc() As System.IO.FileInfo
    Dim explorer_files_loc() As System.IO.FileInfo
    Dim folders_server(1) As String
    Dim files_svr As New ArrayList
    Dim program_files_svr As New ArrayList
    Dim languages_files_svr As New ArrayList
    Dim explorer_files_svr As New ArrayList
    Dim dim_program_files_svr As New ArrayList
    Dim dim_languages_files_svr As New ArrayList
    Dim dim_explorer_files_svr As New ArrayList
    Dim data_ora_program_files_svr As New ArrayList
    Dim data_ora_languages_files_svr As New ArrayList
    Dim data_ora_explorer_files_svr As New ArrayList
    Dim files_to_update As New ArrayList
    Dim program_files_to_update As New ArrayList
    Dim languages_files_to_update As New ArrayList
    Dim explorer_files_to_update As New ArrayList
    Dim bytes_tot As Long
    Dim bytes_program_files As Long
    Dim bytes_languages_files As Long
    Dim bytes_explorer_files As Long
    Dim num_file_updating As Short = 1
    Dim install_folder As String
    Private WithEvents download As New WebClient
    Dim downloading As Boolean
    Dim program As String = "IMPXPLORER.exe"
    Dim cliente As String = ""
    Dim web_address As String

    'Creazione di un nuovo oggetto Applicazione (tramite la classe Applicazione, all'interno della libreria VarApp)
    Dim VarApp As New VarApp.Applicazione

    'Caricamento della Form
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Array con contenuto cartella corrente
        Dim path As String = My.Application.Info.DirectoryPath
        Dim di As New IO.DirectoryInfo(path)
        Dim files_app() As System.IO.FileInfo
        files_app = di.GetFiles("*.exe")

        'Controllo del tipo di applicazione
        For i As Short = 0 To files_app.Length - 1
            If files_app(i).Name = "IMPXPLORER.exe" Then
                program = "IMPXPLORER.exe"
                Dim explorer_path As String = "EXPLORER/"
                web_address = "http://www.vendor.example/NewSite/UPDATE/" & explorer_path
                folders_server(0) = "languages"
                folders_server(1) = "explorer files"
                Exit For
            ElseIf files_app(i).Name = "DEC eXPlorer Lite.exe" Then
                program = "DEC eXPlorer Lite.exe"
                Dim explorer_path As String = "EXPLITE/"
                web_address = "http://www.vendor.example/NewSite/UPDATE/" & explorer_path
                folders_server(0) = "languages"
                folders_server(1) = "explite files"
                Me.BackColor = Color.LightSlateGray
                Lbl_numfiles.BackColor = Color.LightSlateGray
                Exit For
            End If
        Next

        'Chiusura della versione, se in esecuzione
        Dim IXA(0) As Process
        Do
            IXA = System.Diagnostics.Process.GetProcessesByName(program.Remove(program.Length - 4, 4))
            If IXA.Length > 0 Then
                IXA(0).Kill()
                System.Threading.Thread.Sleep(300)
            End If
        Loop While IXA.Length > 0

        'Aggiornamento barra di stato
        Update_StatusStrip()

        'Disabilita i pulsanti Scarica e Cancella download
        Btn_download.Enabled = False
        Btn_cancel.Enabled = False

        'Acquisizione di risorse standard 
        Me.Icon = Me.VarApp.Icon
        Me.PictureBox1.Image = Me.VarApp.LogoProd.Image

        Select Case Me.VarApp.versione
            Case "BELRILIN"
                cliente = "Belrilin"
            Case "Quatero"
                cliente = "Quatero"
            Case "Daldania"
                cliente = "Daldania"
            Case "MG Fenbero"
                cliente = "Fenbero"
            Case "CALRANEX"
                cliente = "Nx"
            Case "ValteDor"
                cliente = "ValteDor"
            Case Else
                MessageBox.Show("Unknown customer.Impxupdater will be closed.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Application.Exit()
        End Select

        'Indica che nessun download è al momento in corso
        downloading = False

    End Sub

    Private Function get_target_path(ByVal path_to_shortcut As String) As String

        'Scopo della funzione: ricavare il path del file mirato da uno shortcut

        'Creazione wsh shell
        Dim wsh_shell As New IWshRuntimeLibrary.WshShell

        'Acquisizione dello shorcut
        Dim shortcut As IWshRuntimeLibrary.IWshShortcut
        shortcut = wsh_shell.CreateShortcut(path_to_shortcut)

        'Definizione path del file mirato
        Return shortcut.TargetPath

    End Function

    'Crea uno shortcut al file specificato, nella destinazione specificata con la descrizione desiderata
    Private Sub create_shortcut(ByVal exe_file As String, ByVal path_to_shortcut As String, ByVal description As String)

        'Scopo della funzione: creare uno sghortcut sul desktop senza effettuare link sui menù avvio

        'Creazione wsh shell
        Dim wsh_shell As New IWshRuntimeLibrary.WshShell

        'Acquisizione dello shorcut
        Dim shortcut As IWshRuntimeLibrary.IWshShortcut
        shortcut = wsh_shell.CreateShortcut(path_to_shortcut & "\" & description)

        'Definizione parametri dello shortcut
        With shortcut
            .TargetPath = My.Application.Info.DirectoryPath & "\" & exe_file
            .WindowStyle = 1 'Finestra normale
            .IconLocation = My.Application.Info.DirectoryPath & "\" & program & ",0" 'Definizione icona
            .Save()
        End With

    End Sub

    'Cancella uno shortcut creato al file passato tramite parametro
    Private Sub delete_shortcut(ByVal exe_file As String, ByVal path_to_shortcut As String)

        'Scopo della funzione: cancellare uno shortcut

        'Array con lista di tutti gli shortcut presenti nella cartella indicata
        Dim shortcut_list() As String
        shortcut_list = Directory.GetFiles(path_to_shortcut, "*.lnk")

        'Per ogni shortcut presente, si va ad individuare a quale file è collegato
        For i As Short = 0 To shortcut_list.Length - 1
            Dim file_name As String
            file_name = get_target_path(shortcut_list(i))
            'Se il file è quello da gestire, lo shorcut viene cancellato
            If file_name = My.Application.Info.DirectoryPath & "\" & exe_file Then
                File.Delete(shortcut_list(i))
            End If
        Next

    End Sub

    'Timer - gestione della barra di stato su base temporale
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'Ogni secondo viene aggiornato lo stato della barra di stato
        Update_StatusStrip()

    End Sub

    'Aggiorna Lo stato della connesisone per quanto riguarda lo strip status, e aggiorna la data
    Private Sub Update_StatusStrip()

        'Verifica della connessione a Internet
        Try
            Dim req As WebRequest = WebRequest.Create("http://www.vendor.example")
            Dim resp As WebResponse = req.GetResponse()
            resp.Close()
            ToolStripStatusLabel2.ForeColor = Color.Lime
            ToolStripStatusLabel2.Text = "Connected"
        Catch ex As WebException
            ToolStripStatusLabel2.ForeColor = Color.Red
            ToolStripStatusLabel2.Text = "Disconnected"
        End Try

        'Aggiornamento della data e dell'ora corrente
        ToolStripStatusLabel3.Text = Now.ToString

    End Sub

    'Download
    Private Sub Btn_download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_download.Click

        install_folder = My.Application.Info.DirectoryPath & "\Temp\"

        If Connection_available() Then

            'L'aggiornamento prevede una connessione a internet attiva
            'Creazione della cartella temp di destinazione dei file da aggiornare
            If Not IO.Directory.Exists(install_folder) Then
                IO.Directory.CreateDirectory(install_folder)
            End If

            'Creazione dell'array di file da aggiornare
            Elenca_file_toupdate()

            'Disabilitazione dei pulsanti Download e Aggiorna
            Btn_check.Enabled = False
            Btn_download.Enabled = False
            Btn_cancel.Enabled = True
            downloading = True

            'Download del primo file
            Try
                download.DownloadFileAsync(New Uri(web_address & cliente & "/" & files_to_update(0)), crea_directory(install_folder & files_to_update(0).Replace("/", "\")))
            Catch
                'Download non avviato: ripristino dello stato
                files_to_update.Clear()
                downloading = False
                Btn_cancel.Enabled = False
                Btn_check.Enabled = True
            End Try

        Else

            'Se la connessione non è disponibile, l'evento si interrompe
            MessageBox.Show("Check if there is an available connection.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Controllo in chiusura. Se in fase di download, viene mantenuta la form aperta
        'Se su clicca sulla x mentre si è in fase di download, il download prosegue
        If downloading Then
            e.Cancel = True
        End If
    End Sub

    'Crea il path di installazione passato tramite parametro. Se uno o più directory sono assenti, queste vengono create
    Private Function crea_directory(ByVal path As String) As String

        Dim path_temp As String = ""

        'Crea splitt delle directory
        Dim destination_path() As String
        destination_path = path.Split("\")

        For i As Short = 0 To destination_path.Length - 2

            'Percorso contruito per directory individuale
            path_temp &= destination_path(i) & "\"
        Next

        'Se il percorso non esiste viene creata la directory
        If Not IO.Directory.Exists(path_temp) Then
            IO.Directory.CreateDirectory(path_temp)
        End If

        Return path

    End Function

    'Individua e inserisce i file da aggiornare all'interno di un array unico
    Private Sub Elenca_file_toupdate()

        'Scopo della funzione: individuare e creare l'array dei file da aggiornare

        Dim i As Short

        If CheckedListBox1.GetItemChecked(0) Then
            For i = 0 To program_files_to_update.Count - 1
                If Is_inside_folder(install_folder, program_files_to_update(i)) Then
                    files_to_update.Add(program_files_to_update(i))
                End If
            Next
        End If

        If CheckedListBox1.GetItemChecked(1) Then
            For i = 0 To languages_files_to_update.Count - 1
                If Is_inside_folder(install_folder, languages_files_to_update(i)) Then
                    files_to_update.Add(languages_files_to_update(i))
                End If
            Next
        End If

        If CheckedListBox1.GetItemChecked(2) Then
            For i = 0 To explorer_files_to_update.Count - 1
                If Is_inside_folder(install_folder, explorer_files_to_update(i)) Then
                    files_to_update.Add(explorer_files_to_update(i))
                End If
            Next
        End If

    End Sub

    'Verifica che il file indicato dal server resti all'interno della cartella di destinazione
    Private Function Is_inside_folder(ByVal base_folder As String, ByVal relative_name As String) As Boolean

        Try
            Dim base_full As String = IO.Path.GetFullPath(base_folder)
            If Not base_full.EndsWith(IO.Path.DirectorySeparatorChar) Then
                base_full &= IO.Path.DirectorySeparatorChar
            End If
            Dim target_full As String = IO.Path.GetFullPath(base_folder & CStr(relative_name).Replace("/", "\"))
            Return target_full.StartsWith(base_full, StringComparison.OrdinalIgnoreCase) AndAlso target_full.Length > base_full.Length
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs) Handles download.DownloadFileCompleted

        'Scopo della funzione: controllare la procedura di download da server (inclusa la fase di installazione)

        If e.Cancelled Or e.Error IsNot Nothing Then

            'L'utente ha interrotto il download, oppure il download del file non è riuscito

            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Temp\") Then
                IO.Directory.Delete(My.Application.Info.DirectoryPath & "\Temp\", True)
            End If

            'Pulisce l'array dei file aggiornabili
            files_to_update.Clear()

            'Pulisce la listbox laterale
            CheckedListBox1.Items.Clear()

            'Pulizia barra di download
            ProgressBar1.Value = 0

            'Ripristino etichette
            Lbl_numfiles.Text = ""
            Lbl_bytes.Text = ""
            Lbl_bytes_tot.Text = ""

            'Disabilitazione pulsante cancella
            Btn_cancel.Enabled = False

            'Riattivazione del pulsante di verifica
            Btn_check.Enabled = True

            'Reimpostazione variabile download
            downloading = False

            'Reimpostazione variabile num_file_updating
            num_file_updating = 1

            'Download non riuscito: nessun file viene installato
            If e.Error IsNot Nothing Then
                MessageBox.Show("The download failed: no file has been installed.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Else

            'Pulizia barra di download
            ProgressBar1.Value = 0
            Lbl_numfiles.Text = ""

            If num_file_updating = files_to_update.Count Then

                'Se l'aggiornamento è alla stato finale, i file vengono installati e si aggiornano gli shortchut necessari

                Install(install_folder)

                Lbl_bytes.Text = ""
                Lbl_bytes_tot.Text = ""

                'Reimpostazione variabile num_file_updating
                num_file_updating = 1

                CheckedListBox1.Items.Clear()

                'Disabilitazione Pulsante Cancella e Pulizia
                Btn_cancel.Enabled = False
                Btn_check.Enabled = False
                downloading = False

                MessageBox.Show("Download and installation completed with success.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else

                'Se ci sono ancora file da aggiornare viene continuato il download
                download.DownloadFileAsync(New Uri(web_address & cliente & "/" & files_to_update(num_file_updating)), crea_directory(install_folder & files_to_update(num_file_updating).Replace("/", "\")))

                'incremento della variabile che indica il numero del file corrente in esecuzione
                num_file_updating += 1

            End If

        End If

    End Sub

    'Cancella i file locali non più presenti sul server
    Private Sub Delete_Unused_Files()

        'Scopo della funzione: cancellare file non più presenti sul server

        Dim files_non_utilizzabili As New ArrayList
        Dim file_locali_schema() As System.IO.FileInfo

        'Attuale percorso Esplora Risorse 
        Dim attuale_percorso As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"

        'Lettura dei file della cartella Diagrams
        Dim di As New IO.DirectoryInfo(attuale_percorso & folders_server(1) & "\Diagrams")
        file_locali_schema = di.GetFiles("*.*")

        'Per ogni file presente localmente viene effettuata la verifica circa la sua presenza all'interno del server
        For i As Short = 0 To file_locali_schema.Length - 1
            'Se il file non è presente sul server viene rimosso
            If Not (explorer_files_svr.Contains(folders_server(1) & "/Diagrams/" & file_locali_schema(i).Name)) Then
                File.Delete(attuale_percorso & folders_server(1) & "\Diagrams\" & file_locali_schema(i).Name)
            End If
        Next

        'Ripetizione delle stesse operazioni per le altre cartelle
        attuale_percorso = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        di = New IO.DirectoryInfo(attuale_percorso & folders_server(1) & "\Firmware")
        file_locali_schema = di.GetFiles("*.*")

        For i As Short = 0 To file_locali_schema.Length - 1
            If Not (explorer_files_svr.Contains(folders_server(1) & "/Firmware/" & file_locali_schema(i).Name)) Then
                File.Delete(attuale_percorso & folders_server(1) & "\Firmware\" & file_locali_schema(i).Name)
            End If
        Next

        attuale_percorso = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        di = New IO.DirectoryInfo(attuale_percorso & folders_server(1) & "\Gas Injectors")
        file_locali_schema = di.GetFiles("*.*")

        For i As Short = 0 To file_locali_schema.Length - 1
            If Not (explorer_files_svr.Contains(folders_server(1) & "/Gas Injectors/" & file_locali_schema(i).Name)) Then
                File.Delete(attuale_percorso & folders_server(1) & "\Gas Injectors\" & file_locali_schema(i).Name)
            End If
        Next

        attuale_percorso = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        di = New IO.DirectoryInfo(attuale_percorso & folders_server(1) & "\Sensors")
        file_locali_schema = di.GetFiles("*.*")

        For i As Short = 0 To file_locali_schema.Length - 1
            If Not (explorer_files_svr.Contains(folders_server(1) & "/Sensors/" & file_locali_schema(i).Name)) Then
                File.Delete(attuale_percorso & folders_server(1) & "\Sensors\" & file_locali_schema(i).Name)
            End If
        Next

    End Sub

    'Procedura di Installazione
    Private Sub Install(ByVal source_folder As String)

        'Scopo della funzione: incapsulare tutte le attività procedurali di installazione degli update

        'Cartella temporanea contenente i file da copiare
        Dim files() As System.IO.FileInfo
        Dim di As New IO.DirectoryInfo(source_folder)
        files = di.GetFiles("*.*", SearchOption.TopDirectoryOnly)
        Dim cartella_copiatura As String = My.Application.Info.DirectoryPath & "\"

        'Copia dei file in testa alla cartella temp
        If files.Length > 0 Then
            For i As Short = 0 To files.Length - 1
                IO.File.Copy(source_folder & files(i).Name, cartella_copiatura & files(i).Name, True)
            Next
        End If

        'Copia della cartella languages, solo se la stessa è presente all'interno della cartella di upload
        If IO.Directory.Exists(source_folder & "languages\") Then
            cartella_copiatura = My.Application.Info.DirectoryPath & "\languages\"
            CopyDirectory(source_folder & "languages\", cartella_copiatura, True)
        End If

        'Copia della cartella explorer files, solo se la stessa è presente all'interno della cartella di upload
        If IO.Directory.Exists(source_folder & folders_server(1) & "\") Then
            cartella_copiatura = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & folders_server(1) & "\"
            CopyDirectory(source_folder & folders_server(1) & "\", cartella_copiatura, True)
        End If

        'Creazione del Log di Aggiornamento
        Write_log(source_folder)

        'Cancellazione della cartella temp dopo le operazioni di upload dei file
        If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Temp\") Then
            IO.Directory.Delete(My.Application.Info.DirectoryPath & "\Temp\", True)
        End If

        'Aggiornamento degli shortcut nel caso in cui sia stato aggiornato l'eseguibile principale
        For Each file In files
            If file.Name.Contains(program) Then
                Update_shortcuts()
            End If
        Next

    End Sub

    'Crea il log dei file aggiornati
    Private Sub Write_log(ByVal path As String)

        'Creazione degli array di riferimento
        Dim path_files_dir1 As New ArrayList
        Dim path_files_dir2 As New ArrayList
        Dim path_files_dir3 As New ArrayList
        Dim path_files_dir4 As New ArrayList

        'Array con lista file nella Destinazione Cartella
        Dim di As New IO.DirectoryInfo(path)
        path_files_dir1 = elenca_files_in_dir(path, 0)

        'Array con lista file nella Destinazione Cartella/LANGUAGES (se presente)
        If IO.Directory.Exists(path & "languages\") Then
            di = New IO.DirectoryInfo(path & "languages\")
            path_files_dir2 = elenca_files_in_dir(path & "languages\", 0)
        End If

        'Array con lista file nella Documenti/explorer files (se presente)
        If IO.Directory.Exists(path & folders_server(1) & "\") Then
            di = New IO.DirectoryInfo(path & folders_server(1) & "\")
            path_files_dir4 = elenca_files_in_dir(path & folders_server(1) & "\", 1)
        End If

        'Creazione della cartella del LOG (se non esiste)
        If Not IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Updates\") Then
            IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Updates\")
        End If

        'Creazione del file LOG
        Dim date_name As String = Format(Now, "dd_MM_yyyy_HHmmss")
        Dim LOG_file As String = My.Application.Info.DirectoryPath & "\Updates\" & date_name & ".htm"
        Dim objWriter As New System.IO.StreamWriter(LOG_file)

        'Scrittura dell'elenco dei file aggiornati a partire da tutti gli array
        objWriter.WriteLine("Updated the following files:")
        objWriter.WriteLine("<br>")
        objWriter.WriteLine("<br>")
        objWriter.WriteLine("Date : " & Format(Now(), "dd/MM/yyyy"))
        objWriter.WriteLine("<br>")
        objWriter.WriteLine("Hour : " & Format(Now, "HH.mm.ss"))
        objWriter.WriteLine("<br>")
        objWriter.WriteLine("<br>")

        For i As Short = 0 To path_files_dir1.Count - 1
            objWriter.WriteLine(My.Application.Info.DirectoryPath & "\" & path_files_dir1(i) & "<br>")
        Next

        For j As Short = 0 To path_files_dir2.Count - 1
            objWriter.WriteLine(My.Application.Info.DirectoryPath & "\" & "languages\" & path_files_dir2(j) & "<br>")
        Next

        For z As Short = 0 To path_files_dir4.Count - 1
            objWriter.WriteLine(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & folders_server(1) & "\" & path_files_dir4(z) & "<br>")
        Next

        objWriter.Close()

    End Sub

    'Individua i file e le sottodirectory presenti all'interno di un determinato percorso, restituendo come valore un array
    Private Function elenca_files_in_dir(ByVal path As String, ByVal opt As Byte) As ArrayList

        'Scopo della funzione è di individuare tutti i file presenti all'interno di un determinato path
        'Il parametro opt consente di specificare se è necessario analizzare o meno le sottodirectory

        Dim array_x_ritorno As New ArrayList
        Dim dir As New IO.DirectoryInfo(path)
        Dim dire() As System.IO.FileInfo
        dire = dir.GetFiles("*.*", opt)

        'Riduzione dell'output all'indicazione delle onlye sottodirectory
        For i As Short = 0 To dire.Length - 1
            array_x_ritorno.Add(dire(i).FullName.Substring(path.Length))
        Next

        Return array_x_ritorno

    End Function

    'Procedura di aggiornamento degli shortcut
    Private Sub Update_shortcuts()

        'Scopo della funzione è di individuare tutti gli shortcut collegati al programma principale e rinominare gli stessi

        Dim old_name As String = ""
        Dim aggiornati As Boolean = False
        Dim version_info As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\" & program)
        Dim attuale_versione As String = version_info.FileVersion


        'Acquisizione nome shellspecial del desktop
        Dim shellspecial_desktop As String
        Dim shortcut_files() As String

        shellspecial_desktop = (System.Environment.GetEnvironmentVariable("ALLUSERSPROFILE"))

        Dim start_menù_temp As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
        Dim start_menù() As String = start_menù_temp.Split("\")
        Dim nome_start_menù As String = start_menù(start_menù.Length - 1)

        Dim programs_temp As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs)
        Dim programs() As String = programs_temp.Split("\")
        Dim nome_programs As String = programs(programs.Length - 1)

        Dim desktop_temp As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim desktop() As String = desktop_temp.Split("\")
        Dim nome_desktop As String = desktop(desktop.Length - 1)


        shortcut_files = Directory.GetFiles(shellspecial_desktop & "\" & nome_desktop, "*.lnk", SearchOption.TopDirectoryOnly)

        For i As Short = 0 To shortcut_files.Length - 1
            Dim exe_path As String
            exe_path = get_target_path(shortcut_files(i))
            If exe_path = My.Application.Info.DirectoryPath & "\" & program Then
                aggiornati = True
                Try
                    My.Computer.FileSystem.RenameFile(shortcut_files(i), VarApp.nome_applicazione & " " & attuale_versione & ".lnk")
                    Exit For
                Catch ex As Exception
                End Try
            End If
        Next

        If Not aggiornati Then
            create_shortcut(program, shellspecial_desktop & "\" & nome_desktop, VarApp.nome_applicazione & " " & attuale_versione & ".lnk")
        End If

        shortcut_files = Directory.GetFiles(shellspecial_desktop & "\" & nome_start_menù & "\" & nome_programs, "*.lnk", SearchOption.AllDirectories)
        aggiornati = False

        For i As Short = 0 To shortcut_files.Length - 1
            Dim exe_path As String
            exe_path = get_target_path(shortcut_files(i))
            If exe_path = My.Application.Info.DirectoryPath & "\" & program Then
                aggiornati = True
                Try
                    My.Computer.FileSystem.RenameFile(shortcut_files(i), VarApp.nome_applicazione & " " & attuale_versione & ".lnk")
                    Exit For
                Catch ex As Exception
                End Try
            End If
        Next

    End Sub

    'Procedura di copia directory, completa di sottodirectory. Parametro (opziona) di sovrascrittura in caso di file duplicati
    Private Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)

        Dim SourceDir As New DirectoryInfo(SourcePath)
        Dim DestDir As New DirectoryInfo(DestPath)

        If SourceDir.Exists Then
            If Not DestDir.Parent.Exists Then
                Throw New DirectoryNotFoundException( _
                    "Destination directory does not exist: " & DestDir.Parent.FullName)
            End If

            If Not DestDir.Exists Then
                DestDir.Create()
            End If

            ' Copy all the files of the current directory
            Dim ChildFile As FileInfo
            For Each ChildFile In SourceDir.GetFiles()
                If Overwrite Then
                    ChildFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, ChildFile.Name), True)
                Else
                    ' If Overwrite = false, copy the file only if it does not exist
                    ' this is done to avoid an IOException (file already exists)
                    If Not File.Exists(System.IO.Path.Combine(DestDir.FullName, ChildFile.Name)) Then
                        ChildFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, ChildFile.Name), False)
                    End If
                End If
            Next

            ' Copy all the sub-directories by recursively calling this same routine
            Dim SubDir As DirectoryInfo
            For Each SubDir In SourceDir.GetDirectories()
                CopyDirectory(SubDir.FullName, System.IO.Path.Combine(DestDir.FullName, _
                        SubDir.Name), Overwrite)
            Next
        Else
            Throw New DirectoryNotFoundException( _
                "Source directory does not exist: " & SourceDir.FullName)
        End If

    End Sub

    'Procedura di report relativo all'andamento del download dei file
    Private Sub Download_in_progress(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles download.DownloadProgressChanged

        'Scopo della funzione: dare dei feedback all'utente sullo stato di avanzamento del download del file

        'Visualizzazione del numero del file attualmente in download espressamente via testo
        Lbl_numfiles.Text = "Update " & CStr(num_file_updating) & " out of " & CStr(files_to_update.Count) & " in progress....."
        ProgressBar1.Value = e.ProgressPercentage

    End Sub

    'Pulisce la cache di internet explorer
    Private Sub Pulisci_cache()

        'Cancella i file temporanei della pagina files_in_dir, utilizzata dalla procedura di verifica esistenza files
        Dim di_cache As New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.InternetCache))
        Dim file_cache() As System.IO.FileInfo = Nothing

        If di_cache.Exists Then
            file_cache = di_cache.GetFiles("*.*", SearchOption.TopDirectoryOnly)
            For Each file In file_cache
                If file.Extension = ".htm" Then
                    If file.Name.Contains("files_in_dir") Then
                        file.Delete()
                    End If
                End If
            Next
        End If

    End Sub

    'Procedura di verifica aggiornamenti ftp
    Private Sub Btn_check_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_check.Click

        'Reimpostazione etichetta conteggio bytes
        Lbl_bytes.Text = ""

        'Connessione disponibile
        If Connection_available() Then

            'Inizializzazione di tutte le variabili che l'utente continua ad utilizzare per aggiornare il programma
            explorer_files_svr.Clear()
            languages_files_svr.Clear()
            program_files_svr.Clear()
            dim_explorer_files_svr.Clear()
            dim_languages_files_svr.Clear()
            dim_program_files_svr.Clear()
            data_ora_explorer_files_svr.Clear()
            data_ora_languages_files_svr.Clear()
            data_ora_program_files_svr.Clear()
            files_svr.Clear()
            program_files_to_update.Clear()
            languages_files_to_update.Clear()
            explorer_files_to_update.Clear()
            bytes_tot = 0
            bytes_program_files = 0
            bytes_languages_files = 0
            bytes_explorer_files = 0
            CheckedListBox1.Items.Clear()

            'Apertura del WebBrowser1
            WebBrowser1.Navigate(web_address & cliente & "/files_in_dir.php")

            While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            End While

            Try
                If files_svr.Item(0) <> "" Then

                    'Il server risponde e la procedura indica l'elenco dei file sul server

                    'Array di appoggio con cui vengono aggiornati files_svr, dim_files_svr e data_ora_files_svr
                    Dim temp_array() As String

                    'Popolamento degli array e distinzione tra gli array aggiuntivi programma
                    For i As Short = 0 To files_svr.Count - 2

                        'Tale array splitta in tre parti l'elemento (nome file, dimensione, data_ora)
                        temp_array = files_svr(i).Split("|")

                        'Per ogni elemento dell'array originario viene controllato se c'è la stringa della cartella
                        'languages o di quella explorer files, per assegnarlo all'array corrispondente
                        If temp_array(2).Contains(folders_server(0)) Then
                            languages_files_svr.Add(temp_array(2))
                            dim_languages_files_svr.Add(temp_array(1))
                            data_ora_languages_files_svr.Add(temp_array(0))
                        ElseIf temp_array(2).Contains(folders_server(1)) Then
                            explorer_files_svr.Add(temp_array(2))
                            dim_explorer_files_svr.Add(temp_array(1))
                            data_ora_explorer_files_svr.Add(temp_array(0))
                        Else
                            program_files_svr.Add(temp_array(2))
                            dim_program_files_svr.Add(temp_array(1))
                            data_ora_program_files_svr.Add(temp_array(0))

                        End If

                    Next
                    Dim attuale_dir As String = My.Application.Info.DirectoryPath & "\"

                    'Verifica la presenza dei PROGRAM FILES presenti SUL SERVER all'interno della cartella corrente
                    'Per i file PROGRAM FILES
                    For i As Short = 0 To program_files_svr.Count - 1
                        'Nel caso in cui il file non sia presente localmente, viene segnalato come da aggiornare
                        If Not (IsPresent(attuale_dir & program_files_svr(i))) Then
                            program_files_to_update.Add(program_files_svr(i))
                            bytes_program_files += dim_program_files_svr(i)
                        Else
                            'Nel caso in cui il file sia presente localmente, viene fatta una verifica circa la sua data ed ora
                            'Nel caso in cui la data dell'ftp sia superiore a quella locale, l'array dei files_to_update viene aggiornato
                            If IsPresent(attuale_dir & program_files_svr(i)) And data_ora_program_files_svr(i) > (LastUpdate(attuale_dir & program_files_svr(i))) Then
                                program_files_to_update.Add(program_files_svr(i))
                                bytes_program_files += dim_program_files_svr(i)
                            End If
                        End If
                    Next

                    CheckedListBox1.Items.Add("Number of program files to update: " & CStr(program_files_to_update.Count), True)

                    'Verifica la presenza dei LANGUAGES FILES presenti SUL SERVER all'interno della cartella corrente
                    'Per i file LANGUAGES FILES
                    attuale_dir = My.Application.Info.DirectoryPath & "\"

                    For i As Short = 0 To languages_files_svr.Count - 1
                        'Nel caso in cui il file non sia presente localmente, viene segnalato come da aggiornare
                        If Not (IsPresent(attuale_dir & languages_files_svr(i).Replace("/", "\"))) Then
                            languages_files_to_update.Add(languages_files_svr(i))
                            bytes_languages_files += dim_languages_files_svr(i)
                        Else
                            'Nel caso in cui il file sia presente localmente, viene fatta una verifica circa la sua data ed ora
                            'Nel caso in cui la data dell'ftp sia superiore a quella locale, l'array dei files_to_update viene aggiornato
                            If IsPresent(attuale_dir & languages_files_svr(i).Replace("/", "\")) And data_ora_languages_files_svr(i) > (LastUpdate(attuale_dir & languages_files_svr(i).Replace("/", "\"))) Then
                                languages_files_to_update.Add(languages_files_svr(i))
                                bytes_languages_files += dim_languages_files_svr(i)
                            End If

                        End If

                    Next

                    CheckedListBox1.Items.Add("Number of languages files to update: " & CStr(languages_files_to_update.Count), True)

                    'Verifica la presenza degli Explorer files presenti SUL SERVER all'interno della cartella corrente
                    attuale_dir = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"

                    For i As Short = 0 To explorer_files_svr.Count - 1
                        'Nel caso in cui il file non sia presente localmente, viene segnalato come da aggiornare
                        If Not (IsPresent(attuale_dir & explorer_files_svr(i).Replace("/", "\"))) Then
                            explorer_files_to_update.Add(explorer_files_svr(i))
                            bytes_explorer_files += dim_explorer_files_svr(i)
                        Else
                            'Nel caso in cui il file sia presente localmente, viene fatta una verifica circa la sua data ed ora
                            'Nel caso in cui la data dell'ftp sia superiore a quella locale, l'array dei files_to_update viene aggiornato
                            If (IsPresent(attuale_dir & explorer_files_svr(i).Replace("/", "\")) And data_ora_explorer_files_svr(i) > (LastUpdate(attuale_dir & explorer_files_svr(i).Replace("/", "\")))) Then
                                explorer_files_to_update.Add(explorer_files_svr(i))
                                bytes_explorer_files += dim_explorer_files_svr(i)
                            End If

                        End If

                    Next

                    CheckedListBox1.Items.Add("Number of " & folders_server(1) & " to update: " & CStr(explorer_files_to_update.Count), True)

                    'Se esistono file da aggiornare, allora il pulsante per l'avvio download è abilitato
                    If program_files_to_update.Count <> 0 Or languages_files_to_update.Count <> 0 Or explorer_files_to_update.Count <> 0 Then
                        Btn_download.Enabled = True
                        Btn_cancel.Enabled = False
                        Btn_check.Enabled = False
                    Else
                        MessageBox.Show("There aren't available updates", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If

                Else

                    'Anche in caso di aggiornamento eseguito la lista dei files è nulla, per cui viene visualizzato un
                    'messaggio per l'utente
                    MessageBox.Show("The server doesn't answer.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If
            Catch

                'L'elenco dei file ricevuto dal server non è leggibile
                MessageBox.Show("The server doesn't answer.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        Else

            'Connessione non disponibile
            MessageBox.Show("Check if there is an available connection.", "Impxupdater", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

    End Sub

    'Funzione di controllo presenza file
    Private Function IsPresent(ByVal path As String) As Boolean

        'Questa procedura controlla se il file risulta essere presente in una cartella
        If System.IO.File.Exists(path) = True Then Return True Else Return False

    End Function

    'Stabilisce la data dell'ultimo aggiornamento
    Private Function LastUpdate(ByVal path As String) As Date

        'Se l'orario estivo è in vigore allora 60 minuti devono essere conteggiati
        'A seguito di ciò, si va a definire il fuso orario
        If TimeZone.CurrentTimeZone.IsDaylightSavingTime(System.IO.File.GetLastWriteTime(path)) Then
            Return System.IO.File.GetLastWriteTimeUtc(path).ToLocalTime
        Else
            Return System.IO.File.GetLastWriteTimeUtc(path).ToLocalTime.AddHours(1)
        End If

    End Function

    'Controlla la gestione della connessione a internet
    Private Function Connection_available() As Boolean
        Try

            Dim req As WebRequest = WebRequest.Create("http://www.vendor.example")
            Dim resp As WebResponse = req.GetResponse()
            resp.Close()
            Return True

        Catch ex As WebException

            'Connessione non disponibile
            Return False
        End Try

    End Function

    Private Sub CheckedListBox1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles CheckedListBox1.ItemCheck

        Dim dim_bytes As Long


        Select Case e.Index
            Case 0
                dim_bytes = bytes_program_files
            Case 1
                dim_bytes = bytes_languages_files
            Case 2
                dim_bytes = bytes_explorer_files
        End Select

        If e.NewValue = CheckState.Checked Then
            bytes_tot += dim_bytes
        ElseIf e.NewValue = CheckState.Unchecked Then
            bytes_tot -= dim_bytes
        End If

        If bytes_tot < 1024 Then
            Lbl_bytes_tot.Text = CType(bytes_tot, String) & " Bytes"
        ElseIf bytes_tot >= 1024 And bytes_tot < 1048576 Then
            Lbl_bytes_tot.Text = Format(bytes_tot / 1024, "0.##") & " KB"
        Else
            Lbl_bytes_tot.Text = Format(bytes_tot / 1048576, "0.##") & " MB"
        End If


    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedListBox1.SelectedIndexChanged

        Dim dim_space As Long

        Select Case CheckedListBox1.SelectedIndex
            Case 0
                dim_space = bytes_program_files
            Case 1
                dim_space = bytes_languages_files
            Case 2
                dim_space = bytes_explorer_files
        End Select

        If dim_space < 1024 Then
            Lbl_bytes.Text = CType(dim_space, String) & " Bytes"
        ElseIf dim_space >= 1024 And dim_space < 1048576 Then
            Lbl_bytes.Text = Format(dim_space / 1024, "0.##") & " KB"
        Else
            Lbl_bytes.Text = Format(dim_space / 1048576, "0.##") & " MB"
        End If

    End Sub

    Private Sub Btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_cancel.Click
        'Cancella il download in corso
        download.CancelAsync()

    End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        'Dichiarazione variabile di appoggio
        Dim page_body As String = WebBrowser1.Document.Body.InnerHtml

        'Eliminazione tag HTML e ricostruzione array
        files_svr = Elimina_tag(page_body)

    End Sub

    Private Function Elimina_tag(ByVal stringa As String) As ArrayList

        'Creazione di un pattern in grado di riconoscere i tag 
        Dim Pattern As New System.Text.RegularExpressions.Regex("<[^>]*>")

        'Creazione di un array che sarà la destinazione ultima del metodo
        Dim ArrayRecordSet As New ArrayList

        'Sostituisce i tag presenti all'interno della stringa con il carattere separatore
        Dim stringaTemp As String = Pattern.Replace(stringa, "*")

        'Split della stringa all'interno dell'array
        ArrayRecordSet.AddRange(stringaTemp.Split("*"))

        Return ArrayRecordSet

    End Function

    Private Sub Btn_check_tooltip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_check.MouseHover
        'Visualizzazione messaggio info
        ToolTip1.SetToolTip(Me.Btn_check, "Check for updates")
    End Sub

    Private Sub Btn_download_tooltip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_download.MouseHover
        'Visualizzazione messaggio info
        ToolTip1.SetToolTip(Me.Btn_download, "Download updates")
    End Sub

    Private Sub Btn_cancel_tooltip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_cancel.MouseHover
        'Visualizzazione messaggio info
        ToolTip1.SetToolTip(Me.Btn_cancel, "Cancel download")
    End Sub
End Class
