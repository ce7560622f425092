''' <summary>
''' Conversions by the rules of CType that report a failure instead of throwing.
''' </summary>
Public Module JF_Tools

    ''' <summary>
    ''' Converts value to T as CType does ("08:00" as Date gives 01.01.0001 08:00). Returns False,
    ''' and leaves result unchanged, when the conversion fails.
    ''' </summary>
    Public Function CTypeTry(Of T)(ByVal value As Object, ByRef result As T) As Boolean
        Try
            result = CType(value, T)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts value to T as CType does, or returns defaultValue when the conversion fails.
    ''' </summary>
    Public Function CTypeTryDefault(Of T)(ByVal value As Object, ByVal defaultValue As T) As T
        Dim result As T = defaultValue
        CTypeTry(value, result)
        Return result
    End Function

End Module
