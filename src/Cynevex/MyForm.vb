' Base des fenêtres : raccourcis clavier communs (F1 aide, Ctrl+F ou F3 recherche de mot)
Public Class MyForm
    Inherits ComponentFactory.Krypton.Toolkit.KryptonForm

    Protected Overridable Sub SearchWord()
    End Sub

    Protected Overridable Sub ShowHelp()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.F1
                ShowHelp()
                Return True
            Case Keys.Control Or Keys.F, Keys.F3
                SearchWord()
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
