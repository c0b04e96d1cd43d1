Public Class AutoprovSharedLibs

    Public Class Enumerations

#Region "Enums"

        Public Enum RequestTypes
            NotSet
            AllLicenseCodesIDsOfShop
        End Enum

#End Region 'Enums

    End Class

    Public Class Helpers

#Region "Methods"

        ''' <summary>
        ''' The same key on the client and on the server, from the session ID alone; an empty
        ''' session ID gives a key too.
        ''' </summary>
        Public Shared Function GenerateEncryptionKey(sessionID As String) As String
            Return Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(sessionID & "")))
        End Function

#End Region 'Methods

    End Class

    Public Class Structures

#Region "Classes"

        <Serializable>
        Public Class LicenseCode
            Public LicenseKey As String
            Public ShopInvoiceGUID As String
            Public LicenseCodesPhoneIDs As List(Of LicenseCodesPhoneID)
        End Class

        <Serializable>
        Public Class LicenseCodesPhoneID
            Public LicenseKey As String
            Public PhoneID As String
        End Class

        Public Class Request

            <Serializable>
            Public Class AllShopLicenses
                Public RequestType As Enumerations.RequestTypes
                Public SaltKeyMatch As String
            End Class

        End Class

        Public Class Response

            ''' <summary>
            ''' Exception is Nothing when no error was recorded.
            ''' </summary>
            <Serializable>
            Public Class AllShopLicenses
                Public Exception As Exception
                Public LicenseCodes As List(Of LicenseCode)
            End Class

        End Class

#End Region 'Classes

    End Class

End Class
