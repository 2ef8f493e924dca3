Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Each job of the sign-in page, through the site that start.sh runs. SITE_URL names another site.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' SITE_URL is used as given and the page path appended, so it should carry no trailing slash.
    ''' </summary>
    Private ReadOnly PageUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080") & "/CRM/Login.aspx"
    ''' <summary>
    ''' With redirects off, the 302 itself is inspected. The cookie container keeps the session
    ''' between requests of one test, and xUnit builds a new instance, so a new client, for each
    ''' test.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer})

    Private Function Send(ByVal request As HttpRequestMessage) As HttpResponseMessage
        Return Client.SendAsync(request).Result
    End Function

    Private Function Body(ByVal response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Opens the page, then posts the sign-in form back with its view state, as a full or an
    ''' asynchronous postback of the update panel.
    ''' </summary>
    Private Function SignIn(ByVal sUserName As String, ByVal sPassword As String, Optional ByVal async As Boolean = False) As HttpResponseMessage
        Dim page As String = Body(Send(New HttpRequestMessage(HttpMethod.Get, PageUrl)))
        Dim fields As New Dictionary(Of String, String) From {{"txtUsername", sUserName}, {"txtPassword", sPassword}, {"btnLogin", "Login"}}
        For Each name As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' A WebForms postback needs the hidden fields from the page it came from. The pattern
            ' expects id before value, and a field that is not found is posted as "".
            fields(name) = Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
        Next
        Dim request As New HttpRequestMessage(HttpMethod.Post, PageUrl)
        If async Then
            ' These are the fields and header the ASP.NET AJAX client sends for a partial postback
            ' of Updatepanel2 started by btnLogin. The reply is then the delta format, where a
            ' redirect is a pageRedirect entry instead of a 302.
            fields("ScriptManager2") = "Updatepanel2|btnLogin"
            fields("__ASYNCPOST") = "true"
            request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        End If
        request.Content = New FormUrlEncodedContent(fields)
        Return Send(request)
    End Function

    Private Sub AssertRedirected(ByVal response As HttpResponseMessage)
        Assert.Equal(HttpStatusCode.Redirect, response.StatusCode)
        ' Only the end of Location is checked, so a relative or an absolute address both pass.
        Assert.EndsWith("/CRM/CRMDashboard.aspx", response.Headers.Location.ToString())
    End Sub

    Private Sub AssertSignInForm(ByVal response As HttpResponseMessage)
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' The form shown again is recognised by its user name input.
        Assert.Contains("<input name=""txtUsername"" id=""txtUsername"" type=""text""", Body(response))
    End Sub

    <Fact>
    Public Sub OpensTheSignInPage()
        Dim page As String = Body(Send(New HttpRequestMessage(HttpMethod.Get, PageUrl)))
        Assert.StartsWith("<!DOCTYPE html", page)
        ' The page must keep a CRLF and sixteen spaces of indentation between these two tags for
        ' this match to hold.
        Assert.Contains("<div class=""login_box"">" & vbCrLf & "                <form method=""post"" action=""Login.aspx""", page)
        Assert.Contains("<input name=""txtPassword"" id=""txtPassword"" type=""password"" />", page)
        Assert.Contains("<input name=""btnLogin"" id=""btnLogin"" type=""submit"" value=""Login"" />", page)
        ' The progress panel starts hidden and is shown by the AJAX client during an asynchronous
        ' postback.
        Assert.Matches("<div id=""UpdateProgress1"" style=""display:none;"">\s*<img src=""img/Login-load1.gif""[^>]*>\s*Validating User...", page)
        Assert.DoesNotContain("ddlHospital", page)
    End Sub

    <Fact>
    Public Sub SignsInAndRedirectsToTheDashboard()
        AssertRedirected(SignIn("admin", "admin123"))
        ' The desk user has no default hospital and is still sent to the dashboard.
        Assert.Contains("|pageRedirect||/CRM/CRMDashboard.aspx|", Body(SignIn("desk", "desk123", async:=True)))
    End Sub

    <Fact>
    Public Sub SignsInWhenTheHospitalIsCentral()
        ' With every hospital central, both users must still reach the dashboard.
        TestDatabase.Execute("UPDATE hospital SET mh_central = true")
        Try
            AssertRedirected(SignIn("admin", "admin123"))
            AssertRedirected(SignIn("desk", "desk123"))
        Finally
            TestDatabase.Execute("UPDATE hospital SET mh_central = false")
        End Try
    End Sub

    <Fact>
    Public Sub AWrongPasswordOrEmptyFieldsShowTheFormAgain()
        AssertSignInForm(SignIn("admin", "desk123"))
        AssertSignInForm(SignIn("", ""))
    End Sub

    <Fact>
    Public Sub AFailureShowsItsMessageAndIsLogged()
        ' Assumes the site runs from src, four folders above the test output folder, so its
        ' AddToLogFile writes to src/App_Data.
        Dim logFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/ErrorLog.txt")
        ' Renaming the table makes the hospital query fail with PostgreSQL's undefined-table code
        ' 42P01. The Finally restores the table before the log is checked, so later tests have it
        ' even if an assertion fails.
        TestDatabase.Execute("ALTER TABLE hospital RENAME TO hospital_away")
        Try
            Assert.Contains("$('#divMessage').html('42P01: relation \""hospital\"" does not exist');", Body(SignIn("admin", "admin123")))
        Finally
            TestDatabase.Execute("ALTER TABLE hospital_away RENAME TO hospital")
        End Try
        Assert.Contains("Exception: 42P01: relation ""hospital"" does not exist Exception Path : /CRM/Login.aspx", File.ReadAllText(logFile))
    End Sub

    <Fact>
    Public Sub SignOutShowsTheForm()
        AssertRedirected(SignIn("admin", "admin123"))
        ' Even though this client has just signed in, Logout=1 must bring back the form and not
        ' the dashboard redirect.
        AssertSignInForm(Send(New HttpRequestMessage(HttpMethod.Get, PageUrl & "?Logout=1")))
    End Sub

    <Fact>
    Public Sub SignsInWithWhatAnotherPageHandsOver()
        ' The user admin and the password admin123, encrypted as the README shows, with the site's key
        ' (HandOverKey in web.config), which the request does not carry.
        Dim handOver As New Dictionary(Of String, String) From {{"txtUData", "stgH7wWVZcMpo9+j7fZVAQ=="}, {"txtPData", "Vq6gYkBODp38ZbueVlteaw=="}}
        ' There is no GET and no view state here: the encrypted values are posted straight to the
        ' page, which decrypts them with its own key.
        AssertRedirected(Send(New HttpRequestMessage(HttpMethod.Post, PageUrl) With {.Content = New FormUrlEncodedContent(handOver)}))
        ' With the user value empty, the hand-over must not sign anyone in.
        handOver("txtUData") = ""
        AssertSignInForm(Send(New HttpRequestMessage(HttpMethod.Post, PageUrl) With {.Content = New FormUrlEncodedContent(handOver)}))
    End Sub

End Class
