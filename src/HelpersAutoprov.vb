Partial Public Class HelpersAutoprov

    Public Class DB

#Region "Methods"

        Public Shared Function GetTableName(table As AutoprovConsts.dbTables) As String
            Return table.ToString
        End Function

#End Region 'Methods

    End Class

    Public Class Enums

#Region "Enums"

        ''' <summary>
        ''' Errors stand below 9001, the ResponseSuccess_* statuses from 9001 on.
        ''' </summary>
        Public Enum ResponseStatus
            NotSet = 0
            FeatureDisabled
            MissingSessionId
            MissingLicuId
            MissingSchemeGuid
            WrongBrandIdFormat
            OutdatedScheme
            MissingParentWindow
            PA_EmptyPhoneID
            PA_CustomerNumberDoesNotMatch
            PA_NoRegisteredPhoneMatchesLicense
            PA_SchemeDoesNotMatch
            PA_BrandIdHasWrongFormat
            PA_BrandIdHasNegativeValue
            PA_BrandIdIsNotAllowed
            PA_CouldNotMatchLicense
            APR_COULD_NOT_LOAD_APR_TEMPLATE
            APR_ERROR_WHILE_GENERATING_LICENSE
            PA_InactiveState
            PA_CounterIsZero
            PA_Expired
            PA_MaxNumberOfDevicesReached
            PA_PhoneBanned
            ResponseSuccess_PR_NoExistingPhone = 9001
            ResponseSuccess_PR_PhoneExists
            ResponseSuccess_PR_PhoneReplaced
            ResponseSuccess_PDR_NoUsableLicenseFound
            ResponseSuccess_PDR_LicenseMarkedToDelete
        End Enum

#End Region 'Enums

    End Class

    Public Class Helpers

        Public Class Resources

#Region "Methods"

            ''' <summary>
            ''' The texts of baseName embedded in App.dll, whose neutral texts are in defaultLCID's
            ''' language (1033). The thread's UI culture is set to LCID, so GetString takes that
            ''' language's texts where the project has them and the neutral ones elsewhere.
            ''' </summary>
            Public Shared Function GetResourceManager(defaultLCID As Integer, LCID As Integer, baseName As String) As System.Resources.ResourceManager
                Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(LCID)
                Return New System.Resources.ResourceManager(baseName, GetType(Resources).Assembly)
            End Function

            ''' <summary>
            ''' A key with no text gives "", or the key itself when keyIfMissing.
            ''' </summary>
            Public Shared Function GetString(res As System.Resources.ResourceManager, keyIfMissing As Boolean, key As String) As String
                Return If(res.GetString(key), If(keyIfMissing, key, ""))
            End Function

#End Region 'Methods

        End Class

    End Class

    Public Class LICID

#Region "Methods"

        ''' <summary>
        ''' The ID is trimmed and upper-cased in place (Nothing becomes ""); its left part is what
        ''' stands before the first dash, the whole ID where it has none.
        ''' </summary>
        Public Shared Sub ParseLICID(ByRef licID As String, ByRef licID_Left As String)
            licID = UCase(Trim(licID))
            licID_Left = Split(licID, "-")(0)
        End Sub

#End Region 'Methods

    End Class

    Public Class Queries2

        Public Class NinjaLicensing

#Region "Methods"

            Public Shared Sub AddLicenseErrorLog(status As Enums.ResponseStatus, schemeGUID As String, cuNr As String, licenseKey As String, licID As String, brandID As Integer)
                Dim sql = "INSERT INTO " & DB.GetTableName(AutoprovConsts.dbTables.LicenseErrorLog) & " (Created, Status, SchemeGUID, CuNr, LicenseKey, LicID, BrandID) VALUES (NOW(), @Status, @SchemeGUID, @CuNr, @LicenseKey, @LicID, @BrandID)"
                Using con = HelpersObnorelPublic.SQL2.OpenConnection(), cmd As New MySqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@Status", CInt(status))
                    cmd.Parameters.AddWithValue("@SchemeGUID", schemeGUID)
                    cmd.Parameters.AddWithValue("@CuNr", cuNr)
                    cmd.Parameters.AddWithValue("@LicenseKey", licenseKey)
                    cmd.Parameters.AddWithValue("@LicID", licID)
                    cmd.Parameters.AddWithValue("@BrandID", brandID)
                    cmd.ExecuteNonQuery()
                End Using
            End Sub

#End Region 'Methods

        End Class

    End Class

End Class
