Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class CRM_Login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs only on the first request, not on postbacks. A Logout value of 1 ends the session.
    ''' Otherwise, encrypted txtUData and txtPData request values are decrypted and used to log in
    ''' without the form.
    ''' </summary>
    Protected Sub btnLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Load
        If IsPostBack = False Then
            If Request("Logout") = 1 Then
                Session.Abandon()
                txtUsername.Focus()
            Else
                Dim objGenFunc As New GenFunction
                ' This is the hand-over login path. Both values are decrypted with the HandOverKey
                ' app setting, and the username is put into the textbox so it stays visible if
                ' validation fails.
                If Request("txtUData") <> "" Then
                    Dim U As String
                    Dim P As String
                    U = objGenFunc.GetDecriptData(Request("txtUData"), System.Configuration.ConfigurationManager.AppSettings("HandOverKey"))
                    txtUsername.Value = U
                    P = objGenFunc.GetDecriptData(Request("txtPData"), System.Configuration.ConfigurationManager.AppSettings("HandOverKey"))
                    ValidateUser(U, P)
                End If
                txtUsername.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form submit path passes both textboxes into the same ValidateUser flow that the
    ''' hand-over path uses.
    ''' </summary>
    Protected Sub btnLogin_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.ServerClick
        Dim sUserName As String
        Dim sPassword As String
        sUserName = txtUsername.Value
        sPassword = txtPassword.Value
        ValidateUser(sUserName, sPassword)
    End Sub

    ''' <summary>
    ''' Returns True once a user is found and a redirect is queued. Returns False for unknown
    ''' credentials or any exception. Both callers ignore the result and rely on the session values
    ''' and the shown message.
    ''' </summary>
    Private Function ValidateUser(ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Dim objFuncation As New GenFunction
        Dim User As New UserProfileDto
        Dim UserDOM As New UserProfileBLL
        Dim UserRight As New UserRightsDto
        Dim LocDOM As New HospitalBLL
        Dim LoCDto As New HospitalDto
        Dim criteria As New Criteria
        Dim CrmDOM As New CrmBLL
        Try
            User = CrmDOM.ValidateUser(sUserName, sPassword)
            ' An empty UserCode from CrmBLL means the credentials were rejected.
            If User.UserCode <> "" Then
                ' Takes the first hospital from an unfiltered Retrieve. If the list is empty,
                ' ElementAtOrDefault gives Nothing, so the later LoCDto member reads throw and end
                ' in the Catch.
                LoCDto = LocDOM.Retrieve(criteria).ElementAtOrDefault(0)
                Session("UserCode") = User.UserCode
                Session("UserName") = User.UserName
                Session("Designation") = User.UserDesignation
                Session("Pwd") = User.UserPassword
                Session("UserRealName") = User.UserRealName
                Session("DoCode") = User.DoctorCode
                ' Starts as the first hospital's code and is replaced below by the user's default
                ' hospital when one is set.
                Session("HoCode") = LoCDto.HospitalCode
                Session("LockSession") = "N"
                Me.ViewState("DModule") = "CRM"
                ' For a non-central hospital, the group comes straight from the profile. For a
                ' central one, it is looked up per hospital.
                If LoCDto.CentralHospital = False Then
                    Session("grpID") = User.GroupCode
                    If User.DefaultHospital.Trim.Length > 0 Then
                        Session("HoCode") = User.DefaultHospital
                    Else
                        Session("HoCode") = LoCDto.HospitalCode
                    End If
                    RedirectModule(User.DefaultModule)
                Else
                    ' The user's groups table is searched for the row whose MH_CODE matches the
                    ' default hospital, and that row supplies the group key.
                    Dim UserGroupDt As DataTable = New UserProfileBLL().GetUserGroups(User.UserCode)
                    Me.ViewState("UserGroupDt") = UserGroupDt
                    If User.DefaultHospital.Trim.Length > 0 Then
                        Session("HoCode") = User.DefaultHospital
                        ' Single quotes are doubled, so a code such as O'B becomes 'O''B' inside
                        ' the Select filter expression.
                        Dim Rows() As DataRow = UserGroupDt.Select("[MH_CODE]='" & User.DefaultHospital.Replace("'", "''") & "'")
                        ' If no row matches, grpID keeps whatever value the session already held.
                        If Rows.Count > 0 Then
                            Session("grpID") = Rows(0)("GRP_KEY")
                        End If
                        RedirectModule("CRM")
                    Else
                        RedirectModule("CRM")
                    End If
                End If
            Else
                ' Clears every session key the success path sets, so a failed attempt leaves no
                ' identity from an earlier login.
                Session("UserCode") = ""
                Session("UserName") = ""
                Session("Designation") = ""
                Session("HoCode") = ""
                Session("grpID") = ""
                Session("Pwd") = ""
                Session("UserRealName") = ""
                Session("DoCode") = ""
                Session("HoCode") = ""
                Session("LockSession") = "N"
                ShowMessage(True, "Invalid username or password.")
                Return False
            End If
            Return True
        Catch ex As Exception
            ShowMessage(True, ex.Message)
            objFuncation.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds jQuery that shows and fills #divMessage and, if AutoHide is set, fades it out after
    ''' 3000 ms. The message is JavaScript-encoded so quotes cannot end the html('...') string.
    ''' </summary>
    Private Sub ShowMessage(ByVal Visible As Boolean, Optional ByVal sMessage As String = "", Optional ByVal AutoHide As Boolean = True)
        Dim sScript As String = ""
        If Visible = True Then
            sScript = "$('#divMessage').show();"
            sScript = sScript & "$('#divMessage').stop(true,true).fadeIn('slow');"
            sScript = sScript & "$('#divMessage').html('" & System.Web.HttpUtility.JavaScriptStringEncode(sMessage) & "');"
            If AutoHide = True Then
                sScript = sScript & "$('#divMessage').stop(true,true).delay(3000).fadeOut('slow');"
            End If
        Else
            sScript = "$('#divMessage').hide('slow');"
        End If
        ' The key is the time to the second, so two blocks registered in the same second share a
        ' key and only the first is emitted.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss"), sScript, True)
    End Sub

    ''' <summary>
    ''' Every module name leads to CRMDashboard.aspx. Passing False keeps the response from ending
    ''' the request, so ValidateUser carries on and returns True.
    ''' </summary>
    Private Sub RedirectModule(ByVal ModuleShortName As String)
        Try
            Response.Redirect("CRMDashboard.aspx", False)
        Catch ex As Exception
            ShowMessage(True, ex.Message)
        End Try
    End Sub

End Class
