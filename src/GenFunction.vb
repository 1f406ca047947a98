''' <summary>
''' General functions shared by the pages: date parsing and the error log.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Parses the text exactly in the given format (for example "dd/MM/yyyy"). Returns False and
    ''' leaves the result untouched when the text does not fit the format or is not a real date.
    ''' </summary>
    Public Function ConvertToDate(ByVal strDate As String, ByRef dtResult As DateTime, ByVal strFormat As String) As Boolean
        Dim dtParsed As DateTime
        If Not DateTime.TryParseExact(strDate, strFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtParsed) Then
            Return False
        End If
        dtResult = dtParsed
        Return True
    End Function

    ''' <summary>
    ''' Appends one timestamped entry with the message, the exception and the two strings to
    ''' App_Data/ErrorLog.txt.
    ''' </summary>
    Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strInfo1 As String, ByVal strInfo2 As String)
        Dim strEntry As String = Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & strMessage & Environment.NewLine & ex.ToString & Environment.NewLine & strInfo1 & " " & strInfo2 & Environment.NewLine
        IO.File.AppendAllText(Web.Hosting.HostingEnvironment.MapPath("~/App_Data/ErrorLog.txt"), strEntry)
    End Sub
End Class
