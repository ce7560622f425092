Imports System.Text

Public Module JF_StringBuilder

    ''' <summary>
    ''' Removes, in place, the characters at the end of sb that are in chars.
    ''' </summary>
    Public Sub TrimEndChar(ByVal sb As StringBuilder, ByVal chars As Char())
        Dim length As Integer = sb.Length
        While length > 0 AndAlso Array.IndexOf(chars, sb(length - 1)) >= 0
            length -= 1
        End While
        sb.Length = length
    End Sub

End Module
