' Stand-in for ComponentFactory.Krypton.Toolkit: KryptonPanel, KryptonLabel, KryptonTrackBar and
' KryptonMessageBox as plain Windows Forms controls and the standard message box.
Namespace ComponentFactory.Krypton.Toolkit

    Public Class KryptonPanel
        Inherits Panel
        Implements ISupportInitialize
        Public Property PanelBackStyle As PaletteBackStyle
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class KryptonLabel
        Inherits Label

        Public Class LabelValues
            Private ReadOnly _owner As Label
            Friend Sub New(owner As Label)
                _owner = owner
            End Sub
            Public Property Text As String
                Get
                    Return _owner.Text
                End Get
                Set(value As String)
                    _owner.Text = value
                End Set
            End Property
        End Class

        Public Sub New()
            AutoSize = True
            Values = New LabelValues(Me)
        End Sub
        Public Property LabelStyle As LabelStyle
        Public ReadOnly Property StateCommon As New PaletteContent
        Public ReadOnly Property Values As LabelValues
    End Class

    Public Class KryptonTrackBar
        Inherits TrackBar
        Public Property BackStyle As PaletteBackStyle
        Public Property DrawBackground As Boolean
        Public Property PaletteMode As PaletteMode
        Public Property TrackBarSize As PaletteTrackBarSize
        Public Property VolumeControl As Boolean
    End Class

    Public NotInheritable Class KryptonMessageBox
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            ' This stub shows the standard Windows Forms message box, so none of Krypton's palette
            ' styling or its own box is used.
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

End Namespace
