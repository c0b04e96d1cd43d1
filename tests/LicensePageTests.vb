''' <summary>
''' Requests license.aspx from the running site and checks its HTML and the rows it wrote to
''' LicenseErrorLog. Licensing is never enabled, so every request ends in the FeatureDisabled alert,
''' status 1, with one log row. That row shows how the query was parsed. RequestUrlParams is also
''' built from a bare HttpRequest to check its fields one at a time.
''' </summary>
Public Class LicensePageTests

    <Fact>
    Public Sub LicensePage_ShowsFeatureDisabledAlertAndLogsParsedQuery()
        TestSite.Query("DELETE FROM LicenseErrorLog; DELETE FROM Schemes; INSERT INTO Schemes VALUES ('scheme-1', NULL)")
        Dim html = New Net.WebClient().DownloadString(TestSite.Url & "license.aspx?id=scheme-1&sessionId=s1&licid=l-1&cunr=7107-[X]-123--4&bid=5&pid=2&lcid=1033&isDemo=0&parentWindow=TFRMSETTINGSEDITOR&aid=" & TestSite.ClientEncrypt("abcd-efgh-ijkl-mnop-qrst", "s1"))

        Assert.Contains(String.Format("<img src='images/ico32_alert.png' /><br>ERROR [{0}] FeatureDisabled</div></form>", CInt(HelpersAutoprov.Enums.ResponseStatus.FeatureDisabled)), html)
        Assert.DoesNotContain("div_footer", html)
        ' Traced: cunr drops the [X] segment and the empty one, the decrypted key loses its dashes
        ' and is upper-cased, and licid is upper-cased.
        Assert.Equal("1|scheme-1|7107-123-4|ABCDEFGHIJKLMNOPQRST|L-1|5", TestSite.Query("SELECT GROUP_CONCAT(CONCAT_WS('|', Status, SchemeGUID, CuNr, LicenseKey, LicID, BrandID)) FROM LicenseErrorLog"))
    End Sub

    ''' <summary>
    ''' Missing or undecryptable values still get the alert page, with the footer.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("?id=unknown&sessionId=s1&aid=not+base64&bid=x&parentWindow=TfrmLicenseSplash")>
    Public Sub LicensePage_BadQuery_StillShowsAlert(query As String)
        TestSite.Query("DELETE FROM LicenseErrorLog")
        Dim html = New Net.WebClient().DownloadString(TestSite.Url & "license.aspx" & query)

        Assert.Contains("ERROR [1] FeatureDisabled", html)
        Assert.Contains("id=""div_footer""", html)
        ' CONCAT_WS skips NULLs, so the empty middle means an empty SchemeGUID was logged, even
        ' for id=unknown; a missing or non-numeric bid logs 0.
        Assert.Equal("1||0", TestSite.Query("SELECT GROUP_CONCAT(CONCAT_WS('|', Status, SchemeGUID, BrandID)) FROM LicenseErrorLog"))
    End Sub

    ''' <summary>
    ''' RequestUrlParams' rules; {0} in the query stands for "l-1" encrypted with session s1.
    ''' </summary>
    <Theory>
    <InlineData("cunr=7107-[X]-123--4", "CuNr", "7107-123-4")>
    <InlineData("cunr=7107-My Template", "CuNr", "")>
    <InlineData("sessionId=s1&licid=l-1&oid={0}", "OldLicID", "")>
    <InlineData("sessionId=s1&licid=l-2&oid={0}", "OldLicID", "L-1")>
    <InlineData("isDemo=1", "isDemo", "True")>
    <InlineData("state=1", "isDemo", "True")>
    <InlineData("isDemo=2", "isDemo", "False")>
    <InlineData("lcid=1031", "LangCode", "1031")>
    <InlineData("lcid=de", "LangCode", "1033")>
    <InlineData("parentWindow=tfrmlicensesplash", "Window", "TfrmLicenseSplash")>
    <InlineData("parentWindow=other", "Window", "NotSet")>
    Public Sub RequestUrlParams_ParsesQuery(query As String, field As String, expected As String)
        Dim request As New System.Web.HttpRequest("license.aspx", TestSite.Url & "license.aspx", String.Format(query, TestSite.ClientEncrypt("l-1", "s1")))
        Dim params As New HelpersLicenseForm.RequestUrlParams(request, 1033)
        ' Each row reads one public field by name: an oid equal to licid gives no OldLicID, and a
        ' non-numeric lcid falls back to the 1033 passed in.
        Assert.Equal(expected, params.GetType.GetField(field).GetValue(params).ToString)
    End Sub

End Class
