Imports AutoprovSharedLibs.Structures

''' <summary>
''' Posts requests to the shop licenses service as a shop's client would, and decrypts each answer
''' under the session's key.
''' </summary>
Public Class ShopLicensesTests

    ''' <summary>
    ''' The mixed case is on purpose: Global_asax lower-cases the path before matching it.
    ''' </summary>
    Private Const ServiceUrl As String = TestSite.Url & "services/licensing/Response/ShopLicenses?sessionid="

    ''' <summary>
    ''' A request as a shop's client makes it, under the key of keySessionID; Nothing gives an empty body.
    ''' </summary>
    Private Shared Function Body(keySessionID As String, saltSessionID As String, type As AutoprovSharedLibs.Enumerations.RequestTypes) As Byte()
        If keySessionID Is Nothing Then Return New Byte() {}
        ' The salt is the key of saltSessionID, so a salt session other than the key session fails
        ' only the salt check.
        Dim request As New Request.AllShopLicenses With {.RequestType = type, .SaltKeyMatch = AutoprovSharedLibs.Helpers.GenerateEncryptionKey(saltSessionID)}
        ' Binary-serialized, gzipped, then AES-encrypted under the key session's key with the IV
        ' leading.
        Return HelpersObnorelPublic.Data.SerializeObject(request, True, AutoprovSharedLibs.Helpers.GenerateEncryptionKey(keySessionID))
    End Function

    Private Shared Function Post(sessionID As String, data As Byte(), Optional client As Net.WebClient = Nothing) As Response.AllShopLicenses
        ' Even a failed request must answer with bytes that decrypt under the URL session's key;
        ' an empty session ID still yields a key.
        Dim answer = If(client, New Net.WebClient).UploadData(ServiceUrl & sessionID, data)
        Return HelpersObnorelPublic.Data.DeserializeObject(Of Response.AllShopLicenses)(answer, True, AutoprovSharedLibs.Helpers.GenerateEncryptionKey(sessionID))
    End Function

    <Fact>
    Public Sub ShopLicenses_AnswersSoldCodesWithTheirOwnPhones()
        TestSite.Query("DELETE FROM LicensesCodes; DELETE FROM LicensesCodesPhoneIDs;
            INSERT INTO LicensesCodes VALUES ('AAAA', 'invoice-1'), ('BBBB', 'invoice-2'), ('CCCC', '');
            INSERT INTO LicensesCodesPhoneIDs VALUES ('AAAA', 'p1'), ('AAAA', 'p2'), ('CCCC', 'p3')")
        Dim client As New Net.WebClient
        Dim answer = Post("s1", Body("s1", "s1", AutoprovSharedLibs.Enumerations.RequestTypes.AllLicenseCodesIDsOfShop), client)

        ' ResponseBYTE turns octet_stream into application/octet-stream by replacing the
        ' underscore.
        Assert.Equal("application/octet-stream", client.ResponseHeaders("Content-Type"))
        Assert.Equal("attachment; filename=data.bin", client.ResponseHeaders("Content-Disposition"))
        Assert.Null(answer.Exception)
        ' CCCC has an empty invoice, so it and its phone p3 are left out, while BBBB is sold with
        ' no phone. Keys and phones are sorted so that the check does not rest on the answer's
        ' order.
        Assert.Equal("AAAA:p1,p2 BBBB:", String.Join(" ", answer.LicenseCodes.OrderBy(Function(c) c.LicenseKey).Select(Function(c) c.LicenseKey & ":" & String.Join(",", c.LicenseCodesPhoneIDs.Select(Function(p) p.PhoneID).OrderBy(Function(p) p)))))
    End Sub

    <Fact>
    Public Sub ShopLicenses_NoCodeSold_AnswersEmptyList()
        ' A NULL invoice counts as unsold too, like the empty one above.
        TestSite.Query("DELETE FROM LicensesCodes; INSERT INTO LicensesCodes VALUES ('CCCC', NULL)")
        Dim answer = Post("s1", Body("s1", "s1", AutoprovSharedLibs.Enumerations.RequestTypes.AllLicenseCodesIDsOfShop))
        Assert.Null(answer.Exception)
        ' An empty list and no exception, whereas a failed request leaves LicenseCodes as Nothing.
        Assert.Empty(answer.LicenseCodes)
    End Sub

    ''' <summary>
    ''' Each mistake is answered, under the session's key, with its exception chain (newest
    ''' outermost) and without reading the database.
    ''' </summary>
    <Theory>
    <InlineData("", "", "", 1, "Empty Session ID")>
    <InlineData("s1", Nothing, Nothing, 1, "Empty request data bytes|Empty request data http input stream")>
    <InlineData("s1", "s2", "s2", 1, "Could not deserialize request data")>
    <InlineData("s1", "s1", "s2", 1, "Salt key does not match")>
    <InlineData("s1", "s1", "s1", 0, "Wrong request type")>
    Public Sub ShopLicenses_Mistakes_AnswerExceptionChain(sessionID As String, keySessionID As String, saltSessionID As String, type As Integer, expected As String)
        ' Type 0 is NotSet and 1 is AllLicenseCodesIDsOfShop. The s1/s2/s2 row is encrypted under
        ' s2's key, so the s1 service cannot deserialize it.
        Dim answer = Post(sessionID, Body(keySessionID, saltSessionID, CType(type, AutoprovSharedLibs.Enumerations.RequestTypes)))
        Dim messages As New List(Of String)
        Dim ex = answer.Exception
        ' Outermost first: for the empty body, the bytes message wraps the stream message.
        Do While ex IsNot Nothing
            messages.Add(ex.Message)
            ex = ex.InnerException
        Loop
        Assert.Equal(expected, String.Join("|", messages))
        Assert.Null(answer.LicenseCodes)
    End Sub

End Class
