Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Repeatable on nearly any target and not inherited by derived types.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly Or AttributeTargets.Class Or AttributeTargets.Struct Or AttributeTargets.Enum Or AttributeTargets.Method Or AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Event Or AttributeTargets.Interface Or AttributeTargets.Parameter Or AttributeTargets.Delegate, AllowMultiple:=True, Inherited:=False), ComVisible(True)> _
Friend NotInheritable Class ComponentInfoAttribute
    Inherits Attribute

''' <summary>
''' These defaults hold unless named arguments override them: every flag True and a fixed Caption.
''' </summary>
Public Sub New()
    Me.Visible = True
    Me.Editable = True
    Me.Caption = "Jomy"
    Me.Tracked = True
End Sub

Public Property Visible() As Boolean

Public Property Editable() As Boolean

Public Property Caption() As String

Public Property Tracked() As Boolean

End Class
