Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Assembly-level only, once. GetFlag returns the constructor argument; Enabled starts True
''' independently.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=False, Inherited:=False), ComVisible(True)> Friend NotInheritable Class ToggleAttribute
    Inherits Attribute
    Private _required As Boolean

    Public Sub New(ByVal required As Boolean)
        _required = required
        Me.Enabled = True
    End Sub

    Public Function GetFlag() As Boolean
        Return _required
    End Function

    Public Property Enabled() As Boolean
End Class
