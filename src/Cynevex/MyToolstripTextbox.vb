' Zone de texte de la barre d'état où l'on tape le mot à vérifier
Public Class MyToolstripTextbox
    Inherits ToolStripTextBox
End Class
