''' <summary>
''' The application class of Global.asax. Each session starts on the hospital that Web.config
''' names (appSettings "HoCode"); the pages read it from Session("HoCode").
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("HoCode") = System.Web.Configuration.WebConfigurationManager.AppSettings("HoCode")
    End Sub
End Class
