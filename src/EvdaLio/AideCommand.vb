' Hands a bound command's parameter, converted to a string, to PushPage of the Aide given at
' construction. The command is always executable.
Imports System.Windows.Input

''' <summary>
''' Classe Commande, qui exécute des actions sur le composant
''' </summary>
Public NotInheritable Class AideCommand
    Implements ICommand

#Region "Champs"

    ''' <summary>
    ''' Set once by the constructor, and every Execute goes to it.
    ''' </summary>
    Private _aide As EvdaLio.Aide

#End Region

#Region "Constructeurs"

    Public Sub New(ByVal aide As EvdaLio.Aide)
        _aide = aide
    End Sub

#End Region

#Region "Methodes"

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return True
    End Function

    ''' <summary>
    ''' Never raised here, since CanExecute never changes.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        _aide.PushPage(CStr(parameter))
    End Sub

#End Region

End Class
