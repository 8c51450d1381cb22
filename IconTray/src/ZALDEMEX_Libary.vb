Namespace ZALDEMEX_ClassLibrary
    ''' <summary>
    ''' Wraps modGeneral: each method hands its string to modGeneral and returns that result
    ''' unchanged.
    ''' </summary>
    Public Class ZALDEMEX_Libary
        Public Function ENCRYPT(ByVal value As String) As String
            Return modGeneral.Encrypt(value)
        End Function

        Public Function DECRYPT(ByVal value As String) As String
            Return modGeneral.Decrypt(value)
        End Function
    End Class
End Namespace
