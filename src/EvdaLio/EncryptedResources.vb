''' <summary>
''' The store of the strings the code hides. It holds none of them: every id stops here.
''' </summary>
Friend Module EncryptedResources
    Public Function LoadString(ByVal id As Integer) As String
        Throw New NotSupportedException("Hidden string " & id & " is not available.")
    End Function
End Module
