Public Class HelpersNinjaTools

#Region "Methods"

    ''' <summary>
    ''' The clear text of a Base64 value that the client encrypted with key (AES with the SHA-256
    ''' of the key, the IV leading); "" where the value is missing or does not decrypt.
    ''' </summary>
    Public Shared Function DecryptString(value As String, key As String) As String
        Try
            Return Text.Encoding.UTF8.GetString(HelpersObnorelPublic.Data.Crypt(Convert.FromBase64String(value), key, False))
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region 'Methods

End Class
