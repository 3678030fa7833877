' Télécharge l'installateur de la mise à jour en montrant la progression.
' OK quand le fichier est là (ExeFile donne son chemin), Cancel si l'on arrête ou en cas d'erreur.
Public Class dialDownload
    Inherits Form

    ''' <summary>
    ''' The installer always goes to this one fixed name in the temp folder, so each download
    ''' overwrites the last, and a caller reads this path only after an OK result.
    ''' </summary>
    Public ExeFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Cynevex-setup.exe")
    Dim WithEvents Client As New Net.WebClient
    Dim WithEvents btnAnnuler As New Button With {.Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
    Dim Progress As New ProgressBar With {.Dock = DockStyle.Top}
    Dim lblInfo As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 30}

    Public Sub New()
        Text = "Cynevex"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(360, 90)
        Padding = New Padding(10)
        lblInfo.Text = frmMain.LnString(My.Settings.Telechargement)
        btnAnnuler.Text = frmMain.LnString(My.Settings.Annuler)
        ' Docking follows reverse z-order: lblInfo, added last, takes the very top, Progress docks
        ' just under it, and the Cancel button fills the bottom edge.
        Controls.AddRange({btnAnnuler, Progress, lblInfo})
        ' Escape presses btnAnnuler, whose Cancel result closes the dialog, and that closing stops
        ' a running download in FormClosing.
        CancelButton = btnAnnuler
    End Sub

    Private Sub dialDownload_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Starting in Shown puts the window on screen before any progress arrives; the call
        ' returns at once and the file is written to ExeFile.
        Client.DownloadFileAsync(New Uri(My.Settings.UpdateUrl), ExeFile)
    End Sub

    Private Sub Client_DownloadProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs) Handles Client.DownloadProgressChanged
        ' WebClient raises this on the thread that started the download, the UI thread here, so
        ' the bar is set directly.
        Progress.Value = e.ProgressPercentage
    End Sub

    Private Sub Client_DownloadFileCompleted(sender As Object, e As ComponentModel.AsyncCompletedEventArgs) Handles Client.DownloadFileCompleted
        ' Setting DialogResult closes the modal dialog; a cancel and an error both give Cancel,
        ' and only a finished file gives OK.
        DialogResult = If(e.Cancelled OrElse e.Error IsNot Nothing, DialogResult.Cancel, DialogResult.OK)
    End Sub

    Private Sub dialDownload_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any close during the transfer (button, Escape or close box) cancels it.
        If Client.IsBusy Then Client.CancelAsync()
    End Sub
End Class
