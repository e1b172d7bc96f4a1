Imports System.Configuration
Imports System.Drawing
Imports System.Windows.Forms

'Valori dell'applicazione: cliente e nome dalle impostazioni del programma (appSettings), icona e logo
Public Class Applicazione

    Public versione As String = ConfigurationManager.AppSettings("versione")
    Public nome_applicazione As String = ConfigurationManager.AppSettings("nome_applicazione")
    Public Icon As New Icon(GetType(Applicazione).Assembly.GetManifestResourceStream("VarApp.Icon.ico"))
    Public LogoProd As New PictureBox With {.Image = Image.FromStream(GetType(Applicazione).Assembly.GetManifestResourceStream("VarApp.LogoProd.png"))}

End Class
