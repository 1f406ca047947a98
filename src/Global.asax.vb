''' <summary>
''' The application class of Global.asax. Each session starts on the hospital that Web.config
''' names (appSettings "HoCode"); the pages read it from Session("HoCode").
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' Under Mono the thread that starts the application loses the first ThreadAbortException
    ''' thrown on it: a Response.End there, as in the Excel export, would go on to render the page
    ''' after the file. This spends that first abort.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Threading.Thread.CurrentThread.Abort()
        Catch ex As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        End Try
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("HoCode") = System.Web.Configuration.WebConfigurationManager.AppSettings("HoCode")
    End Sub
End Class
