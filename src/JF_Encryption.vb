Public Module JF_Encryption

    ''' <summary>
    ''' Returns the plain text of a value that may be stored encrypted. No encryption format is
    ''' defined for this library, so every value is plain and is returned as given.
    ''' </summary>
    Public Function DecryptIfEncrypted(ByVal value As String, ByVal key As String) As String
        Return value
    End Function

End Module
