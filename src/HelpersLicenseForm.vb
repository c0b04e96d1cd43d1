' Supports the license web pages. RequestUrlParams turns the query string into typed fields,
' decrypting the license key and old license ID with the session ID. CheckQueryString and
' Messages.ShowMessage both take a RequestUrlParams, so that object must be built first.
' CheckQueryString validates the fields and, on failure, replaces the page form with an error box
' and logs the error. ShowMessage fills alert cells from localized strings and positions the alert
' with a jQuery startup script. Formatting groups license keys into blocks of four, and URLs holds
' the relative paths to the stylesheets, icons and scripts.
#Region "Imports"
Imports HelpersAutoprov
Imports HelpersAutoprov.Enums
Imports HelpersObnorelPublic
Imports System.Resources
Imports System.Web.UI

#End Region 'Imports

Public Class HelpersLicenseForm

#Region "Enums"

    ''' <summary>
    ''' Set from the parentWindow query value by a case-insensitive name match; CheckQueryString
    ''' rejects NotSet.
    ''' </summary>
    Public Enum ParentWindow
        NotSet
        TfrmSettingsEditor
        TfrmLicenseSplash
    End Enum

#End Region 'Enums

#Region "Methods"
    ''' <summary>
    ''' The checks run in order and only the first failure is kept. With licensing enabled, a
    ''' session ID present and licid empty, the result is MissingLicuId even if BrandID is also 0.
    ''' Returns True only when no check failed.
    ''' </summary>
    Public Shared Function CheckQueryString(lic As HelpersAutoprov.XLicense.Lic, request As RequestUrlParams, div_footer As HtmlControls.HtmlGenericControl) As Boolean
        Dim err_code As ResponseStatus = ResponseStatus.NotSet
        Dim alert_err_message As String
        Dim p As Page

        If Not lic.Licensing.Enabled Then
            err_code = ResponseStatus.FeatureDisabled
        ElseIf request.SessionID = "" Then
            err_code = ResponseStatus.MissingSessionId
        ElseIf request.LicID = "" Then
            err_code = ResponseStatus.MissingLicuId
        ElseIf request.scheme.GUID = "" Then
            err_code = ResponseStatus.MissingSchemeGuid
        ElseIf request.BrandID = 0 Then
            err_code = ResponseStatus.WrongBrandIdFormat
        ElseIf request.scheme.validUntil.Year > 1899 And request.scheme.validUntil < Today Then
            err_code = ResponseStatus.OutdatedScheme
        ElseIf request.Window = ParentWindow.NotSet Then
            err_code = ResponseStatus.MissingParentWindow
        End If

        ' The footer is hidden for the settings editor whether or not a check failed.
        If request.Window = ParentWindow.TfrmSettingsEditor Then
            div_footer.Visible = False
        End If

        If err_code <> ResponseStatus.NotSet Then
            ' The text is the numeric code followed by the enum name with underscores turned into
            ' spaces, so APR_COULD_NOT_LOAD_APR_TEMPLATE reads "APR COULD NOT LOAD APR TEMPLATE".
            alert_err_message = String.Format("ERROR [{0}] {1}", CType(err_code, Integer), Replace(System.Enum.GetName(GetType(ResponseStatus), err_code), "_", " "))
            p = CType(System.Web.HttpContext.Current.Handler, Page)

            ' All form controls are cleared so that the centred alert box is the only content left
            ' on the page.
            p.Form.Controls.Clear()
            p.Form.InnerHtml = String.Format("<div style='position:absolute;top:40%;left:40%;text-align:center;'><img src='{0}' /><br>{1}</div>", HelpersLicenseForm.URLs.Images.Alert, alert_err_message)

            Queries2.NinjaLicensing.AddLicenseErrorLog(err_code, request.scheme.GUID, request.CuNr, request.LicenseKey, request.LicID, request.BrandID)
        End If

        Return (err_code = ResponseStatus.NotSet)
    End Function

    ''' <summary>
    ''' Removes every space and every occurrence of "7107-", wherever it appears and not only at the
    ''' start. For example, " 7107-123 45" becomes "12345".
    ''' </summary>
    Public Shared Function CustomerNumberWithoutPrefix(inCustomerNumber As String) As String

        inCustomerNumber = Replace(inCustomerNumber, " ", "")
        inCustomerNumber = Replace(inCustomerNumber, "7107-", "")
        Return inCustomerNumber
    End Function

#End Region 'Methods

#Region "Enums"

    Public Enum AlertTypes
        Info
        [Error]
    End Enum

    Public Enum LicenseImportResult
        NotSet
        BadBrand
        LicenseTooOld
        ImportError
    End Enum

    Public Enum SoftphoneApiResponses
        NotSet
        LockPhone
        RestartPhone
        CloseWindow
        TerminatePhone
        ImportLicense
    End Enum

#End Region 'Enums

    Public Class URLs

#Region "Classes"

        Public Class Css

#Region "Fields"

            Public Const License As String = "css/license.css"
            ''' <summary>
            ''' Contains a {0} placeholder that must be filled with String.Format before use.
            ''' </summary>
            Public Const LicenseFormat As String = "css/license_{0}.css"
            Public Const LicenseDalmetro As String = "css/license_dalmetro.css"
            Public Const LicensePrototype As String = "css/license_prototype.css"
            Public Const LicenseVintage As String = "css/license_vintage.css"

#End Region 'Fields

        End Class

        Public Class Images

#Region "Fields"

            Public Const Alert As String = "images/ico32_alert.png"
            Public Const Info As String = "images/ico32_info.png"
            Public Const Ok As String = "images/ico24_ok.png"
            Public Const Warning As String = "images/ico24_warning.png"

#End Region 'Fields

        End Class

        Public Class Javascripts

#Region "Fields"

            Public Const jQuery As String = "js/jquery.min.js"
            Public Const jQueryAK As String = "js/jquery.ak.js"
            Public Const jQueryCenter As String = "js/jquery.center.js"

#End Region 'Fields

        End Class

#End Region 'Classes

    End Class

    Public Class RequestUrlParams

#Region "Fields"

        Public BrandID As Integer
        Public CuNr As String
        Public isDemo As Boolean
        Public LangCode As Integer
        Public LicenseKey As String

        Public LicID As String
        Public LicID_Left As String
        Public OldLicID As String
        Public OldLicID_Left As String
        Public PartnerID As Integer
        Public PreviousLicID As String
        Public scheme As New AutoprovLibs.v2.Structures.DB.Scheme
        Public schemeParams As New List(Of PhoneParams.AprParam)
        Public SessionID As String
        Public SoftwareVersion As String
        Public Window As ParentWindow

#End Region 'Fields

#Region "Constructors"

        ''' <summary>
        ''' Reads all values from the query string. The profile found by the "id" parameter replaces
        ''' the default scheme and scheme parameters.
        ''' </summary>
        Public Sub New(requ As System.Web.HttpRequest, defaultLCID As Integer)
            Dim scheme_Guid = requ.QueryString("id")
            Dim profile = Profiles.GetProfile(scheme_Guid)
            Me.scheme = profile.Scheme
            Me.schemeParams = profile.AprParams
            Me.SessionID = requ.QueryString("sessionId")

            ' isDemo is True when either isDemo or state equals exactly "1".
            Me.isDemo = (IsNumeric(requ.QueryString("isDemo")) AndAlso requ.QueryString("isDemo") = "1") Or (IsNumeric(requ.QueryString("state")) AndAlso requ.QueryString("state") = "1")
            Me.LicID = requ.QueryString("licid")
            Me.OldLicID = requ.QueryString("oid")
            Me.PreviousLicID = requ.QueryString("prevlicid")
            Me.CuNr = requ.QueryString("cunr")
            Me.LicenseKey = requ.QueryString("aid")
            ' A "+" in a query string decodes to a space, so spaces are turned back into "+"
            ' before the value is decrypted with the session ID. The decrypted value is then
            ' passed through GetClearCode.
            Me.LicenseKey = Replace(Me.LicenseKey, " ", "+")
            Me.LicenseKey = HelpersNinjaTools.DecryptString(Me.LicenseKey, Me.SessionID)
            Me.LicenseKey = AutoprovLibs.v1.JugglerLicenser.GetClearCode(Me.LicenseKey)
            Me.SoftwareVersion = ""
            Me.OldLicID = Replace(Me.OldLicID, " ", "+")
            Me.OldLicID = HelpersNinjaTools.DecryptString(Me.OldLicID, Me.SessionID)

            HelpersAutoprov.LICID.ParseLICID(Me.LicID, Me.LicID_Left)
            HelpersAutoprov.LICID.ParseLICID(Me.OldLicID, Me.OldLicID_Left)
            ' An old ID equal to the current one after parsing is dropped, so OldLicID is
            ' non-empty only when it differs.
            If Me.OldLicID = Me.LicID Then Me.OldLicID = ""

            ' When parsing fails, TryParse leaves 0. A missing or non-numeric bid therefore gives
            ' BrandID 0, which CheckQueryString reports as WrongBrandIdFormat. Only lcid falls
            ' back to a given default.
            Int32.TryParse(requ.QueryString("pid"), Me.PartnerID)
            Int32.TryParse(requ.QueryString("bid"), Me.BrandID)
            If Not Int32.TryParse(requ.QueryString("lcid"), Me.LangCode) Then Me.LangCode = defaultLCID
            ' A customer number containing "template" in any case is cleared. Otherwise it is
            ' split on "-" and empty parts and parts starting with "[" are dropped, so
            ' "AB-[x]-123--4" becomes "AB-123-4".
            If Me.CuNr > "" Then
                If Me.CuNr.ToLower.IndexOf("template") > -1 Then
                    Me.CuNr = ""
                Else

                    Dim customerNumberParts = Split(Me.CuNr, "-")
                    Dim keptParts As New ArrayList
                    For i As Integer = 0 To customerNumberParts.Length - 1
                        If customerNumberParts(i) > "" AndAlso Not customerNumberParts(i).StartsWith("[") Then keptParts.Add(customerNumberParts(i))
                    Next
                    Me.CuNr = Common.ArrayToString(keptParts, "-")
                End If
            End If
            Me.Window = ParentWindow.NotSet
            Dim ParentWindowTemp As String = requ.QueryString("parentWindow")
            If ParentWindowTemp > "" Then
                ' Both sides are lowercased, so "tfrmsettingseditor" selects TfrmSettingsEditor;
                ' any other value leaves NotSet.
                If ParentWindowTemp.ToLower = [Enum].GetName(GetType(ParentWindow), ParentWindow.TfrmSettingsEditor).ToLower Then
                    Me.Window = ParentWindow.TfrmSettingsEditor
                ElseIf ParentWindowTemp.ToLower = [Enum].GetName(GetType(ParentWindow), ParentWindow.TfrmLicenseSplash).ToLower Then
                    Me.Window = ParentWindow.TfrmLicenseSplash
                End If
            End If
        End Sub

#End Region 'Constructors

    End Class

    Public Class Formatting

#Region "Methods"

        ''' <summary>
        ''' Emits up to five hyphen-separated groups of four characters. A trailing partial group
        ''' and anything past 20 characters are dropped, so "ABCDEFGHIJ" gives "ABCD-EFGH".
        ''' </summary>
        Public Shared Function FormatCode(licenseKey As String) As String
            Dim _sb As New Text.StringBuilder
            If licenseKey > "" Then
                If licenseKey.Length > 3 Then _sb.Append(licenseKey.Substring(0, 4))
                If licenseKey.Length > 7 Then _sb.AppendFormat("-{0}", licenseKey.Substring(4, 4))
                If licenseKey.Length > 11 Then _sb.AppendFormat("-{0}", licenseKey.Substring(8, 4))
                If licenseKey.Length > 15 Then _sb.AppendFormat("-{0}", licenseKey.Substring(12, 4))
                If licenseKey.Length > 19 Then _sb.AppendFormat("-{0}", licenseKey.Substring(16, 4))
            End If
            Return _sb.ToString()
        End Function

        ''' <summary>
        ''' Uses the same grouping as FormatCode but shows only the first two groups and the last
        ''' two characters. "ABCDEFGHIJKLMNOPQRST" gives "ABCD-EFGH-XXXX-XXXX-XXST".
        ''' </summary>
        Public Shared Function FormatCodeHidden(licenseKey As String) As String
            Dim _sb As New Text.StringBuilder
            If licenseKey > "" Then
                If licenseKey.Length > 3 Then _sb.Append(licenseKey.Substring(0, 4))
                If licenseKey.Length > 7 Then _sb.AppendFormat("-{0}", licenseKey.Substring(4, 4))
                If licenseKey.Length > 11 Then _sb.Append("-XXXX")
                If licenseKey.Length > 15 Then _sb.Append("-XXXX")
                If licenseKey.Length > 19 Then _sb.AppendFormat("-XX{0}", licenseKey.Substring(18, 2))
            End If
            Return _sb.ToString()
        End Function

#End Region 'Methods

    End Class

    Public Class Messages

#Region "Methods"

        ''' <summary>
        ''' Puts the icon and text into the given cells and registers a startup script that places
        ''' the alert div below the anchor element. Only error statuses get the "ERROR [n]"
        ''' prefix.
        ''' </summary>
        Public Shared Sub ShowMessage(responseStatus As ResponseStatus, _
                                      request As RequestUrlParams, _
                                      td_alert_image As System.Web.UI.HtmlControls.HtmlTableCell, _
                                      td_alert_message As System.Web.UI.HtmlControls.HtmlTableCell, _
                                      div_alert_clientID As String, _
                                      td_alertAnchor_clientID As String)
            Dim ImgAlert As System.Web.UI.WebControls.Image
            Dim ImgAlert_src As String
            Dim sbJS As Text.StringBuilder
            Dim crlf As String
            ' Localized strings come from the "messages" resources for the request's LangCode.
            Dim res As ResourceManager = HelpersAutoprov.Helpers.Resources.GetResourceManager(1033, request.LangCode, "messages")
            Dim s_msg As String = ""
            ' Statuses with no case here, or whose lookup leaves s_msg empty, fall back to the
            ' enum name with underscores replaced by spaces.
            Select Case responseStatus
                Case ResponseStatus.PA_EmptyPhoneID
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Empty_phone_id")

                Case ResponseStatus.PA_CustomerNumberDoesNotMatch
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Customer_does_not_match")

                Case ResponseStatus.PA_NoRegisteredPhoneMatchesLicense
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Phone_license_combination_not_found")

                Case ResponseStatus.PA_SchemeDoesNotMatch
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Scheme_does_not_match")

                Case ResponseStatus.PA_BrandIdHasWrongFormat
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Scheme_brand_id_has_a_wrong_format")

                Case ResponseStatus.PA_BrandIdHasNegativeValue
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Scheme_brand_id_has_a_negative_value")

                Case ResponseStatus.PA_BrandIdIsNotAllowed
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Brand_id_is_not_authorized")

                Case ResponseStatus.PA_CouldNotMatchLicense
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_No_corresponding_license_found_into_db")

                Case ResponseStatus.APR_COULD_NOT_LOAD_APR_TEMPLATE
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Could_not_load_APR_template")

                Case ResponseStatus.APR_ERROR_WHILE_GENERATING_LICENSE
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Error_while_generating_license")

                Case ResponseStatus.PA_InactiveState
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_License_is_not_active")

                Case ResponseStatus.PA_CounterIsZero
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_License_counter_0_cause_of_update")

                Case ResponseStatus.PA_Expired
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_License_is_expired")

                Case ResponseStatus.PA_MaxNumberOfDevicesReached
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Max_number_of_licenses_reached")

                Case ResponseStatus.PA_PhoneBanned
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Phone_banned")

                Case ResponseStatus.ResponseSuccess_PR_NoExistingPhone _
                    , ResponseStatus.ResponseSuccess_PR_PhoneExists _
                    , ResponseStatus.ResponseSuccess_PR_PhoneReplaced
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Phone_registeration_succeeded")

                Case ResponseStatus.ResponseSuccess_PDR_NoUsableLicenseFound _
                    , ResponseStatus.ResponseSuccess_PDR_LicenseMarkedToDelete
                    s_msg = HelpersAutoprov.Helpers.Resources.GetString(res, False, "pa_Phone_deregisteration_succeeded")

            End Select


            If s_msg = "" Then
                s_msg = Replace(System.Enum.GetName(GetType(ResponseStatus), responseStatus), "_", " ")
            End If

            ImgAlert_src = URLs.Images.Info
            ' Statuses below the first success status count as errors: they get the "ERROR [n]"
            ' prefix, the alert icon and a log entry. Success statuses show the info icon and are
            ' not logged.
            If responseStatus < ResponseStatus.ResponseSuccess_PR_NoExistingPhone Then
                s_msg = String.Format("ERROR [{0}] {1}", CType(responseStatus, Integer), s_msg)
                ImgAlert_src = URLs.Images.Alert
                Queries2.NinjaLicensing.AddLicenseErrorLog(responseStatus, request.scheme.GUID, request.CuNr, request.LicenseKey, request.LicID, request.BrandID)
            End If

            ImgAlert = New System.Web.UI.WebControls.Image
            td_alert_image.Controls.Add(ImgAlert)
            ImgAlert.ImageUrl = ImgAlert_src

            td_alert_message.InnerHtml = s_msg

            ' On document ready, the script makes the alert div absolutely positioned directly
            ' under the anchor cell: top is the anchor's top plus its height, left is the anchor's
            ' left. The doubled braces in AppendFormat produce literal braces in the script.
            sbJS = New Text.StringBuilder
            crlf = Environment.NewLine
            sbJS.Append(crlf & "$(function(){")
            sbJS.AppendFormat(crlf & "  $('#{0}').css({{", div_alert_clientID)
            sbJS.Append(crlf & "            'position':'absolute',")
            sbJS.AppendFormat(crlf & "      'top':$('#{0}').position().top + $('#{0}').height(),", td_alertAnchor_clientID)
            sbJS.AppendFormat(crlf & "      'left':$('#{0}').position().left", td_alertAnchor_clientID)
            sbJS.Append(crlf & "        });")
            sbJS.Append(crlf & "});")
            Scripts.RegStartupScript(sbJS.ToString, "key_js_license_ShowMessage")

        End Sub

#End Region 'Methods

    End Class

End Class
