Public Class AutoprovConsts

#Region "Enums"

    ''' <summary>
    ''' The site's tables, named as in schema.sql.
    ''' </summary>
    Public Enum dbTables
        LicenseErrorLog
        LicensesCodes
        LicensesCodesPhoneIDs
        Schemes
    End Enum

#End Region 'Enums

End Class
