''' <summary>
''' The license page that a softphone's window opens. It hands over the server's licence.
''' </summary>
Public Class License
    Inherits System.Web.UI.Page

    Protected div_footer As System.Web.UI.HtmlControls.HtmlGenericControl

#Region "Events"

    Protected Sub Page_Load(sender As Object, e As EventArgs)
        Dim request As New HelpersLicenseForm.RequestUrlParams(Me.Request, 1033)
        HelpersLicenseForm.CheckQueryString(New HelpersAutoprov.XLicense.Lic, request, div_footer)
    End Sub

#End Region 'Events

End Class
