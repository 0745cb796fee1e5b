' A user's browser on the page of the site at SITE_URL: it signs in through the sign-in stand-in, sends the
' form's fields back as a browser does, and calls the page method LoadAjax as the page's script does.
Public Class Browser
    Private Const Page As String = "TVRadiologyEquipmentMapping.aspx"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {
        .BaseAddress = New Uri(Environment.GetEnvironmentVariable("SITE_URL") & "/")}
    Private ReadOnly fields As New Dictionary(Of String, String)
    Public Property Html As String
    Public Property Url As Uri

    Public Sub New(ByVal signIn As Boolean)
        If signIn Then
            Read(client.PostAsync("TVLogin.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserCode", "U1"}, {"HoCode", "CL1"}})))
        End If
    End Sub

    Public Function Open() As String
        Return Read(client.GetAsync(Page))
    End Function

    Public Function Field(ByVal name As String) As String
        Return fields(name)
    End Function

    ' Posts the form back with these names and values set, as a click on a control does.
    Public Function Post(ByVal ParamArray namesAndValues() As String) As String
        Dim form As New Dictionary(Of String, String)(fields)
        form("__EVENTTARGET") = ""
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            form(namesAndValues(i)) = namesAndValues(i + 1)
        Next
        Return Read(client.PostAsync(Page, New FormUrlEncodedContent(form)))
    End Function

    ' Clicks the Add image button.
    Public Function ClickAdd() As String
        Return Post("btnAdd.x", "1", "btnAdd.y", "1")
    End Function

    ' Clicks the first link of the list whose name ends with the command's.
    Public Function Click(ByVal link As String) As String
        Return Post("__EVENTTARGET", Regex.Match(Html, "__doPostBack\(&#39;([^&]*\$" & link & ")&#39;").Groups(1).Value)
    End Function

    Public Function LoadAjax(ByVal type As String, ByVal filter As String, ByVal selId As String) As String
        Dim json = String.Format("{{""paramData"":{{""Type"":""{0}"",""ClinicId"":""CL1"",""sFilter"":{1},""SelId"":""{2}""}}}}",
                                 type, If(filter Is Nothing, "null", """" & filter & """"), selId)
        Return Regex.Unescape(Read(client.PostAsync(Page & "/LoadAjax", New StringContent(json, Text.Encoding.UTF8, "application/json"))))
    End Function

    ' Reads the answer, and the fields that the browser would send back from it: inputs and lists that are not disabled.
    Private Function Read(ByVal request As Task(Of HttpResponseMessage)) As String
        Dim response = request.Result
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        fields.Clear()
        For Each control As Match In Regex.Matches(Html, "<input [^>]*>|<select [^>]*>.*?</select>", RegexOptions.Singleline)
            Dim tag = control.Value
            If tag.Contains("disabled") OrElse Regex.IsMatch(tag, "^<input [^>]*type=""(button|submit|image)""") Then Continue For
            If tag.StartsWith("<select") Then
                Dim selected = Regex.Match(tag, "<option selected[^>]*>")
                fields(Attribute(tag, "name")) = Attribute(If(selected.Success, selected, Regex.Match(tag, "<option[^>]*>")).Value, "value")
            Else
                fields(Attribute(tag, "name")) = Attribute(tag, "value")
            End If
        Next
        Return Html
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
