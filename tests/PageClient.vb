''' <summary>
''' Drives the page over HTTP as a browser does: it keeps the session cookie and posts the form's
''' fields back, as the page last rendered them, with the changes a test makes. The page is the one
''' that ./start.sh serves on PORT (8080 by default).
''' </summary>
Public Class PageClient
    Private Shared ReadOnly Url As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/BloodBank/SelectBagsWithStatus.aspx"
    Private ReadOnly http As New HttpClient
    Public Html As String
    Public Response As HttpResponseMessage

    Public Sub New()
        Html = http.GetStringAsync(Url).Result
    End Sub

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(m.Success, Net.WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The hidden and text inputs and the selected value of each list.</summary>
    Public Function Fields() As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input(?:[^>""]|""[^""]*"")*>")
            If Attr(m.Value, "type") = "hidden" OrElse Attr(m.Value, "type") = "text" Then f(Attr(m.Value, "name")) = If(Attr(m.Value, "value"), "")
        Next
        For Each m As Match In Regex.Matches(Html, "<select name=""(\w+)"".*?</select>", RegexOptions.Singleline)
            Dim opt As Match = Regex.Match(m.Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not opt.Success Then opt = Regex.Match(m.Value, "<option value=""([^""]*)""")
            f(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(opt.Groups(1).Value)
        Next
        Return f
    End Function

    ''' <summary>Posts the form with the given name, value pairs changed or added.</summary>
    Public Sub Post(ByVal ParamArray changes() As String)
        Dim f As Dictionary(Of String, String) = Fields()
        For i As Integer = 0 To changes.Length - 1 Step 2
            f(changes(i)) = changes(i + 1)
        Next
        Response = http.PostAsync(Url, New FormUrlEncodedContent(f)).Result
        Html = Response.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>Chooses a bag status by its value, as the list's AutoPostBack does.</summary>
    Public Sub ChooseStatus(ByVal value As String)
        Post("__EVENTTARGET", "DRPbagStatus", "DRPbagStatus", value)
    End Sub

    ''' <summary>Clicks Search with the given dates.</summary>
    Public Sub Search(ByVal fromDate As String, ByVal toDate As String, ByVal ParamArray changes() As String)
        Post({"__EVENTTARGET", "btnRptrSearch", "txtFRMdate", fromDate, "txtTOdate", toDate}.Concat(changes).ToArray)
    End Sub

    Public Function Options(ByVal list As String) As String()
        Dim sel As String = Regex.Match(Html, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(sel, ">([^<]*)</option>").Select(Function(m) m.Groups(1).Value).ToArray
    End Function

    ''' <summary>The bag numbers of the rows that the repeater shows.</summary>
    Public Function Bags() As String()
        Return Regex.Matches(Html, "hidBagNo""[^>]*value=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToArray
    End Function
End Class
