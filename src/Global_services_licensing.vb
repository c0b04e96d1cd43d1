''' <summary>
''' Answers a shop-licenses request: it takes the session ID from the query string, derives a key
''' from it, and reads the request body. It deserializes the body into a request object with that
''' key, then checks the embedded salt key and the request type. Each failed check wraps the earlier
''' failures in a new exception through AddException, and the database is read only when nothing
''' failed. Either way, the response object, holding either the license codes with their phone IDs
''' or the exception chain, is serialized with the same key and sent back as an octet-stream named
''' data.bin.
''' </summary>
Public Class Global_services_licensing

    Public Class Response

#Region "Methods"

        ''' <summary>
        ''' Builds a chain with the newest message outermost: the new exception takes the previous
        ''' root as its inner exception. Starting from Nothing, "Empty Session ID" followed by
        ''' "Wrong request type" leaves an outer "Wrong request type" whose inner is "Empty Session
        ''' ID".
        ''' </summary>
        Private Shared Sub AddException(ByRef rootException As Exception, newExceptionMessage As String)
            rootException = New Exception(newExceptionMessage, rootException)
        End Sub

        Public Shared Sub ShopLicenses()
            Dim zip As Byte()
            Dim inpStream As IO.Stream
            Dim allShopLicenses As New AutoprovSharedLibs.Structures.Response.AllShopLicenses
            Dim _sessionID As String = System.Web.HttpContext.Current.Request.QueryString("sessionid")
            ' An empty session ID is recorded, but the steps below still run, so later checks can
            ' chain further messages onto the same exception.
            If _sessionID = "" Then
                AddException(allShopLicenses.Exception, "Empty Session ID")
            End If
            Dim saltKey As String = AutoprovSharedLibs.Helpers.GenerateEncryptionKey(_sessionID)
            inpStream = System.Web.HttpContext.Current.Request.InputStream
            ' If the stream is Nothing, reading its Length below throws inside the Try, and the
            ' catch chains a second message after this one.
            If inpStream Is Nothing OrElse inpStream.Length = 0 Then
                AddException(allShopLicenses.Exception, "Empty request data http input stream")
            End If
            Try
                zip = HelpersObnorelPublic.InOut.StreamToByteArray(inpStream, inpStream.Length)
                If zip Is Nothing OrElse zip.Length = 0 Then
                    AddException(allShopLicenses.Exception, "Empty request data bytes")
                Else
                    Try
                        Dim allShopLicenses_req As AutoprovSharedLibs.Structures.Request.AllShopLicenses = HelpersObnorelPublic.Data.DeserializeObject(Of AutoprovSharedLibs.Structures.Request.AllShopLicenses)(zip, True, saltKey)

                        ' The key carried inside the payload must equal the key derived from this
                        ' request's session ID.
                        If allShopLicenses_req.SaltKeyMatch <> saltKey Then
                            AddException(allShopLicenses.Exception, "Salt key does not match")
                        End If

                        If allShopLicenses_req.RequestType <> AutoprovSharedLibs.Enumerations.RequestTypes.AllLicenseCodesIDsOfShop Then
                            AddException(allShopLicenses.Exception, "Wrong request type")
                        End If
                    Catch ex As Exception
                        AddException(allShopLicenses.Exception, "Could not deserialize request data")
                    End Try
                End If
            Catch ex As Exception
                AddException(allShopLicenses.Exception, "Empty request data (Unable to convert input stream to bytes)")
            End Try

            ' License data is loaded only when no check above recorded an exception; otherwise the
            ' response carries only the exception chain.
            If allShopLicenses.Exception Is Nothing Then

                Dim licencecodes As List(Of AutoprovSharedLibs.Structures.LicenseCode)

                ' Only license codes with a non-empty ShopInvoiceGUID are selected.
                Dim dtLC = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.LicensesCodes), "LENGTH(ShopInvoiceGUID)>0", "")

                licencecodes = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovSharedLibs.Structures.LicenseCode)(dtLC)

                ' Single quotes are doubled so each key can sit quoted in the IN list; ab'c is
                ' emitted as 'ab''c'.
                Dim licenseKeys As ArrayList = New ArrayList(licencecodes.Select(Function(x) Replace(x.LicenseKey, "'", "''")).ToArray)

                Dim where As String = String.Format("LicenseKey IN ({0})", HelpersObnorelPublic.Common.ArrayToString(licenseKeys, ",", "'", "'"))

                Dim dtLic = HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE(HelpersAutoprov.DB.GetTableName(AutoprovConsts.dbTables.LicensesCodesPhoneIDs), where, "")

                Dim licencecode_phones = HelpersObnorelPublic.Data.DataTableToList(Of AutoprovSharedLibs.Structures.LicenseCodesPhoneID)(dtLic)

                ' Phone rows are matched on the unescaped LicenseKey of each code, so a code with
                ' no phone rows gets an empty list.
                For Each lc In licencecodes
                    lc.LicenseCodesPhoneIDs = licencecode_phones.FindAll(Function(x) x.LicenseKey = lc.LicenseKey)
                Next
                allShopLicenses.LicenseCodes = licencecodes
            End If

            Dim resp = HelpersObnorelPublic.Data.SerializeObject(allShopLicenses, True, saltKey)
            HelpersObnorelPublic.HTTP.ResponseBYTE(resp, "data.bin", HelpersObnorelPublic.HTTP.ResponseType.octet_stream, Nothing)
        End Sub

#End Region 'Methods

    End Class

End Class
