Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

''' <summary>
''' Rich text box that keeps the last mouse position and the text pointer under it, so click
''' handlers can reuse them.
''' </summary>
Public Class RichTextBoxExt
    Inherits RichTextBox
    Public LastPointer As TextPointer 'pointeur destiné à garder la trace de la dernière position connue sur le controle 
    Public MousePosition As New Point
    Public Session As Tchat


#Region "overridables"
    'Effet : surcharge de la procédure d'interception du clic gauche de la souris sur le controle 
    Protected Overrides Sub OnMouseLeftButtonUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The base runs first so Selection already reflects this click.
        MyBase.OnMouseLeftButtonUp(e) 'avant de réellement traiter l'événement "MouseLeftButtonUp" on le laisse d'abord traiter par le RichTextBox

        Dim sel = Selection
        Dim pos_Curseur = sel.Start
        ' Equal start and end means a plain click with no text selected.
        If pos_Curseur.CompareTo(sel.End) = 0 Then 'si l'utilisateur a cliqué sans sélectionner de texte
            sel = Nothing
            ' Session must be set before any click, since its _lastUpdate is read here; CompareTo
            ' returns 1 only when Now is later.
            If Now.CompareTo(Session._lastUpdate) = 1 Then 'si on a déjà effectué une levée (ici et à l'initialisation) 
                ' Within 500 ms of that update, the pointer recorded by the last mouse move
                ' replaces the selection start.
                If Now.Subtract(Session._lastUpdate).TotalMilliseconds < 500 Then 'on verifie si ce nouveau clic de la souris arrive dans moins de 0.5 seconde
                    pos_Curseur = LastPointer
                End If
            End If
        End If
    End Sub

    'Effet : surcharge de la procédure d'interception du bouton droit de la souris sur le controle 
    Protected Overrides Sub OnMouseRightButtonDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        MyBase.OnMouseRightButtonDown(e) 'avant de réellement traiter l'événement "OnMouseRightButtonDown" on le laisse d'abord traiter par le RichTextBox

        Dim pos_Curseur As TextPointer
        If Now.CompareTo(Session._lastUpdate) = 1 Then 'si on a déjà effectué une levée (ici et à l'initialisation) 
            If Now.Subtract(Session._lastUpdate).TotalMilliseconds < 500 Then 'on verifie si ce nouveau clic de la souris arrive dans moins de 0.5 seconde
                pos_Curseur = LastPointer
            Else
                ' Outside the 500 ms window, or when _lastUpdate is not in the past, the position
                ' comes from the click point itself.
                pos_Curseur = GetPositionFromPoint(e.GetPosition(Me))
            End If
        Else
            pos_Curseur = GetPositionFromPoint(e.GetPosition(Me))
        End If

    End Sub

    'Effet : surcharge de la procédure OnMouseMove
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        'Ceci sert à renseigner à tout moment et automatiquement le point "MousePosition" sur le dernier point sur le controle sur lequel le pointeur a été déplacé.
        MousePosition = e.GetPosition(Me)
        ' Recomputed on every move, so it always matches the latest MousePosition.
        LastPointer = Me.GetPositionFromPoint(MousePosition) 'LastPointer est un membre public de la classe et non une variable locale de la procédure
    End Sub


#End Region

End Class
