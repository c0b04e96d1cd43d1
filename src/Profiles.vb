Public Class Profiles

#Region "Classes"

    Public Class Profile
        Public Scheme As New AutoprovLibs.v2.Structures.DB.Scheme
        Public AprParams As New List(Of PhoneParams.AprParam)
    End Class

#End Region 'Classes

#Region "Methods"

    ''' <summary>
    ''' The profile of a scheme; an unknown or missing GUID gives an empty Scheme.
    ''' </summary>
    Public Shared Function GetProfile(schemeGUID As String) As Profile
        Dim profile As New Profile
        Dim dt = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.Schemes), "GUID=@GUID", "", New MySqlParameter("@GUID", schemeGUID))
        profile.Scheme = If(HelpersObnorelPublic.Data.DataTableToList(Of AutoprovLibs.v2.Structures.DB.Scheme)(dt).FirstOrDefault, profile.Scheme)
        Return profile
    End Function

#End Region 'Methods

End Class
