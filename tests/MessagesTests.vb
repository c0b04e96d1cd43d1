Imports HelpersAutoprov.Enums
Imports System.Web

Public Class MessagesTests

    ''' <summary>
    ''' Shown during a page's request; no German texts ship, so lcid 1031 reads English.
    ''' </summary>
    <Theory>
    <InlineData(ResponseStatus.PA_Expired, 1033, "ERROR [20] The license has expired.", "images/ico32_alert.png", 1)>
    <InlineData(ResponseStatus.PA_Expired, 1031, "ERROR [20] The license has expired.", "images/ico32_alert.png", 1)>
    <InlineData(ResponseStatus.ResponseSuccess_PR_PhoneReplaced, 1033, "The phone was registered successfully.", "images/ico32_info.png", 0)>
    <InlineData(ResponseStatus.FeatureDisabled, 1033, "ERROR [1] FeatureDisabled", "images/ico32_alert.png", 1)>
    Public Sub ShowMessage_ShowsTextIconScriptAndLogsErrors(status As ResponseStatus, lcid As Integer, text As String, image As String, logRows As Integer)
        ' Emptied first so that the count below holds only this call's rows.
        TestSite.Query("DELETE FROM LicenseErrorLog")
        Dim page As New UI.Page
        ' A hand-built context with lcid in its query plays the page request outside any web host.
        HttpContext.Current = New HttpContext(New HttpRequest("license.aspx", TestSite.Url & "license.aspx", "lcid=" & lcid), New HttpResponse(IO.TextWriter.Null))
        ' RegStartupScript casts HttpContext.Current.Handler to Page, so without this the
        ' startup-script registration would fail.
        HttpContext.Current.Handler = page
        Dim td_alert_image As New UI.HtmlControls.HtmlTableCell, td_alert_message As New UI.HtmlControls.HtmlTableCell

        HelpersLicenseForm.Messages.ShowMessage(status, New HelpersLicenseForm.RequestUrlParams(HttpContext.Current.Request, 1033), td_alert_image, td_alert_message, "div_alert", "td_alertAnchor")

        ' FeatureDisabled expects only its enum name after the number, unlike PA_Expired's
        ' sentence.
        Assert.Equal(text, td_alert_message.InnerHtml)
        ' The icon arrives as an Image control, the first child of the image cell.
        Assert.Equal(image, CType(td_alert_image.Controls(0), UI.WebControls.Image).ImageUrl)
        Assert.True(page.ClientScript.IsStartupScriptRegistered(page.GetType, "key_js_license_ShowMessage"))
        ' Error statuses (PA_Expired is 20, FeatureDisabled is 1) log one row;
        ' ResponseSuccess_PR_PhoneReplaced, 9003, logs none.
        Assert.Equal(logRows, CInt(TestSite.Query("SELECT COUNT(*) FROM LicenseErrorLog WHERE Status = " & CInt(status))))
    End Sub

End Class
