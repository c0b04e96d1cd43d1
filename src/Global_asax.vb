Public Class Global_asax
    Inherits System.Web.HttpApplication

#Region "Events"

    ''' <summary>
    ''' The shop licenses service has no page: its path, in any case, is answered here.
    ''' </summary>
    Protected Sub Application_BeginRequest(sender As Object, e As EventArgs)
        If LCase(Request.AppRelativeCurrentExecutionFilePath) = "~/services/licensing/response/shoplicenses" Then
            Global_services_licensing.Response.ShopLicenses()
        End If
    End Sub

#End Region 'Events

End Class
