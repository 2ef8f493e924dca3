' Builds the page for a two-step sign-in: a username and password panel that is shown first, and a
' hospital drop-down panel that starts hidden. Both panels sit in one UpdatePanel, so switching
' between them needs only a partial postback. On the first construction the constructor caches a
' string resource and a file dependency list in shared fields. FrameworkInitialize then points
' each instance at that resource and calls __BuildControlTree, which nests the builders: form,
' then ScriptManager, UpdateProgress and UpdatePanel, then the two panel divs. Each builder stores
' its new control in the inherited field of the same name before returning it.
Imports System.Data.SqlClient
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data.OleDb
Imports System.IO.Compression

Namespace ASP
''' <summary>
''' Implementing IRequiresSessionState gives every request to this page read and write access to
''' session state. The control fields that the builders assign are declared in CRM_Login, not here.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class crm_login_aspx
    Inherits Global.CRM_Login
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Declaration"

    ''' <summary>
    ''' Shared by every instance in the application domain. Only the first constructor to see it
    ''' False reads the resource and the dependency list.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Filled once by ReadStringResource. FrameworkInitialize hands it to every later instance
    ''' through SetStringResourcePointer.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped form of the two dependency paths. FrameworkInitialize attaches it to each instance
    ''' so the page is tied to changes in those files.
    ''' </summary>
    Private Shared __fileDependencies As Object

#End Region

#Region "Event"

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/CRM/Login.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            ' In VB the array bound is the last index, so this array has two slots, 0 and 1.
            Dim dependencies(1) As String
            dependencies(0) = "~/CRM/Login.aspx"
            dependencies(1) = "~/CRM/Login.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If

        ' ScriptTimeout is measured in seconds and is set on every construction, not only inside
        ' the one-time block.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' With False, handlers named like Page_Load are not wired up automatically, so any page event
    ''' handler must be attached explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        ' The base setup runs first, so the page is initialised before its children are added.
        MyBase.FrameworkInitialize()
        ' This must come before __BuildControlTree, because CreateResourceBasedLiteralControl
        ' reads its markup through this pointer.
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        ' Turns on request validation, so form, query string and cookie values are checked for
        ' markup-like content when they are first read. A failing value throws instead of reaching
        ' handler code.
        Request.ValidateInput()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        ' Fixed value that the page framework uses to tie view state to this page type. Changing
        ' it makes view state posted by older copies of the page unusable.
        Return -1680425007
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        ' Adds no behaviour of its own; the whole page lifecycle runs in the base implementation.
        MyBase.ProcessRequest(context)
    End Sub

#End Region

#Region "Function"

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlScriptManager2() As System.Web.UI.ScriptManager
        ' The manager is created before any control that depends on it, and the form builder adds
        ' it first.
        Dim manager As System.Web.UI.ScriptManager = New System.Web.UI.ScriptManager()
        ScriptManager2 = manager
        manager.ID = "ScriptManager2"
        ' Setting this to True turns off the browser capability check, so partial rendering is
        ' offered to every client.
        manager.SupportsPartialRendering = True
        manager.EnablePartialRendering = True
        Return manager
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control3(ByVal __ctrl As System.Web.UI.Control)
        Dim parser As System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                        <img src=""img/Login-load1.gif"" style=""vertical-align: middle"" />" & vbCrLf & "                        Validating User..." & vbCrLf & "                    "))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlUpdateProgress1() As System.Web.UI.UpdateProgress
        Dim progress As System.Web.UI.UpdateProgress = New System.Web.UI.UpdateProgress()
        UpdateProgress1 = progress
        ' The template is built only when the control instantiates it, and
        ' __BuildControl__control3 then adds the spinner image and text as a single literal.
        progress.ProgressTemplate = New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControl__control3))
        progress.ID = "UpdateProgress1"
        ' The fixed position keeps the indicator in place while the panel underneath is being
        ' replaced.
        ' Mono's UpdateProgress does not implement IAttributeAccessor: there the style is left out.
        If TypeOf CObj(progress) Is System.Web.UI.IAttributeAccessor Then DirectCast(progress, System.Web.UI.IAttributeAccessor).SetAttribute("style", "position: fixed; margin-top: 180px;" & vbCrLf & "                    margin-left: 40px; color: White;")
        Return progress
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltxtUsername() As System.Web.UI.HtmlControls.HtmlInputText
        Dim input As System.Web.UI.HtmlControls.HtmlInputText = New System.Web.UI.HtmlControls.HtmlInputText()
        txtUsername = input
        ' autofocus is a boolean HTML attribute, so the empty value still focuses the username box
        ' on load.
        DirectCast(input, System.Web.UI.IAttributeAccessor).SetAttribute("type", "text")
        DirectCast(input, System.Web.UI.IAttributeAccessor).SetAttribute("autofocus", "")
        input.Name = "txtUsername"
        input.ID = "txtUsername"
        Return input
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControltxtPassword() As System.Web.UI.HtmlControls.HtmlInputPassword
        Dim input As System.Web.UI.HtmlControls.HtmlInputPassword = New System.Web.UI.HtmlControls.HtmlInputPassword()
        txtPassword = input
        DirectCast(input, System.Web.UI.IAttributeAccessor).SetAttribute("type", "password")
        input.Name = "txtPassword"
        input.ID = "txtPassword"
        Return input
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivMessage() As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim div As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        divMessage = div
        DirectCast(div, System.Web.UI.IAttributeAccessor).SetAttribute("class", "divMessage")
        div.ID = "divMessage"
        Dim parser As System.Web.UI.IParserAccessor = div
        ' The div holds only whitespace at first, so the message area is empty until code changes
        ' its content.
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtnLogin() As System.Web.UI.HtmlControls.HtmlInputSubmit
        Dim button As System.Web.UI.HtmlControls.HtmlInputSubmit = New System.Web.UI.HtmlControls.HtmlInputSubmit()
        btnLogin = button
        DirectCast(button, System.Web.UI.IAttributeAccessor).SetAttribute("type", "submit")
        button.Value = "Login"
        button.Name = "btnLogin"
        button.ID = "btnLogin"
        Return button
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivLogin() As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim div As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        divLogin = div
        ' Setting TemplateControl makes the div and its children resolve against this page. The
        ' same is done for divHospital.
        div.TemplateControl = Me
        div.ID = "divLogin"
        ' Only this panel renders at first; a hidden control writes no HTML at all.
        div.Visible = True
        Dim usernameBox As System.Web.UI.HtmlControls.HtmlInputText
        Dim passwordBox As System.Web.UI.HtmlControls.HtmlInputPassword
        Dim messageDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim loginButton As System.Web.UI.HtmlControls.HtmlInputSubmit
        Dim parser As System.Web.UI.IParserAccessor = div
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            <h3>" & vbCrLf & "                                Login</h3>" & vbCrLf & "                            <div>" & vbCrLf & "                                <label>" & vbCrLf & "                                    Username:</label>" & vbCrLf & "                                "))
        usernameBox = __BuildControltxtUsername()
        parser.AddParsedSubObject(usernameBox)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            </div>" & vbCrLf & "                            <div>" & vbCrLf & "                                <label>" & vbCrLf & "                                    Password:" & vbCrLf & "                                </label>" & vbCrLf & "                                "))
        passwordBox = __BuildControltxtPassword()
        parser.AddParsedSubObject(passwordBox)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            </div>" & vbCrLf & "                            "))
        ' The children are added in render order: username, password, message area, then the Login
        ' button inside the bottom div. Moving a call moves that element in the output.
        messageDiv = __BuildControldivMessage()
        parser.AddParsedSubObject(messageDiv)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            <div class=""bottom"">" & vbCrLf & "                                "))
        loginButton = __BuildControlbtnLogin()
        parser.AddParsedSubObject(loginButton)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                                <div class=""clear"">" & vbCrLf & "                                </div>" & vbCrLf & "                            </div>" & vbCrLf & "                        "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlddlHospital() As System.Web.UI.WebControls.DropDownList
        Dim list As System.Web.UI.WebControls.DropDownList = New System.Web.UI.WebControls.DropDownList()
        ddlHospital = list
        ' The page skin is applied before ID and CssClass are set, so the explicit CssClass
        ' overrides any skin value.
        list.ApplyStyleSheetSkin(Me)
        list.ID = "ddlHospital"
        list.CssClass = "HospitalClass"
        Return list
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivHosMessage() As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim div As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        divHosMessage = div
        DirectCast(div, System.Web.UI.IAttributeAccessor).SetAttribute("class", "divMessage")
        div.ID = "divHosMessage"
        Dim parser As System.Web.UI.IParserAccessor = div
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlbtnSelect() As System.Web.UI.HtmlControls.HtmlInputSubmit
        Dim button As System.Web.UI.HtmlControls.HtmlInputSubmit = New System.Web.UI.HtmlControls.HtmlInputSubmit()
        btnSelect = button
        DirectCast(button, System.Web.UI.IAttributeAccessor).SetAttribute("type", "submit")
        button.Value = "Select"
        button.Name = "btnSelect"
        button.ID = "btnSelect"
        Return button
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControldivHospital() As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim div As System.Web.UI.HtmlControls.HtmlGenericControl = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        divHospital = div
        div.TemplateControl = Me
        div.ID = "divHospital"
        ' Hidden controls produce no markup, so the drop-down and Select button stay out of the
        ' page until server code sets Visible to True. Because the div sits inside the
        ' UpdatePanel, that change can arrive through a partial refresh.
        div.Visible = False
        Dim hospitalList As System.Web.UI.WebControls.DropDownList
        Dim messageDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim selectButton As System.Web.UI.HtmlControls.HtmlInputSubmit
        Dim parser As System.Web.UI.IParserAccessor = div
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            <h3>" & vbCrLf & "                                Hospital</h3>" & vbCrLf & "                            <div>" & vbCrLf & "                                "))
        hospitalList = __BuildControlddlHospital()
        parser.AddParsedSubObject(hospitalList)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            </div>" & vbCrLf & "                            "))
        messageDiv = __BuildControldivHosMessage()
        parser.AddParsedSubObject(messageDiv)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                            <div class=""bottom"">" & vbCrLf & "                                "))
        selectButton = __BuildControlbtnSelect()
        parser.AddParsedSubObject(selectButton)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                                <div class=""clear"">" & vbCrLf & "                                </div>" & vbCrLf & "                            </div>" & vbCrLf & "                        "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControl__control4(ByVal __ctrl As System.Web.UI.Control)
        Dim loginDiv, hospitalDiv As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim parser As System.Web.UI.IParserAccessor = __ctrl
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                        "))
        ' divLogin is built and added before divHospital, which fixes their order in the output
        ' and in the control collection.
        loginDiv = __BuildControldivLogin()
        parser.AddParsedSubObject(loginDiv)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                        "))
        hospitalDiv = __BuildControldivHospital()
        parser.AddParsedSubObject(hospitalDiv)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                    "))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControlUpdatepanel2() As System.Web.UI.UpdatePanel
        Dim panel As System.Web.UI.UpdatePanel = New System.Web.UI.UpdatePanel()
        Updatepanel2 = panel
        ' The ContentTemplate is instantiated by the panel itself, so the two panel divs and their
        ' fields exist only once the panel creates its content.
        panel.ContentTemplate = New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControl__control4))
        panel.ID = "Updatepanel2"
        Return panel
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function __BuildControl__control2() As System.Web.UI.HtmlControls.HtmlForm
        Dim form As System.Web.UI.HtmlControls.HtmlForm = New System.Web.UI.HtmlControls.HtmlForm()
        ' The form keeps no field of its own; its class attribute is the only styling set here.
        DirectCast(form, System.Web.UI.IAttributeAccessor).SetAttribute("class", "login active")
        Dim manager As System.Web.UI.ScriptManager
        Dim progress As System.Web.UI.UpdateProgress
        Dim panel As System.Web.UI.UpdatePanel
        Dim parser As System.Web.UI.IParserAccessor = form
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                "))
        ' The ScriptManager has to come before the UpdateProgress and the UpdatePanel, because the
        ' framework rejects those controls when no manager has been added ahead of them.
        manager = __BuildControlScriptManager2()
        parser.AddParsedSubObject(manager)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                "))
        ' No AssociatedUpdatePanelID is set, so the indicator appears during an asynchronous
        ' postback from any update panel on the page.
        progress = __BuildControlUpdateProgress1()
        parser.AddParsedSubObject(progress)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                "))
        panel = __BuildControlUpdatepanel2()
        parser.AddParsedSubObject(panel)
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "                "))
        Return form
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As crm_login_aspx)
        ' InitializeCulture runs before any control is created, so culture-dependent settings
        ' apply to everything built afterwards.
        InitializeCulture()
        Dim form As System.Web.UI.HtmlControls.HtmlForm
        Dim parser As System.Web.UI.IParserAccessor = __ctrl
        ' The markup before the form, from the document start onward, comes from a slice of the
        ' cached string resource and not from an inline literal.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 2357, False))
        form = __BuildControl__control2()
        parser.AddParsedSubObject(form)
        ' This trailing literal closes the wrapper divs, the body and the html element that the
        ' resource markup opened. Editing one side without the other leaves the HTML unbalanced.
        parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & "            </div>" & vbCrLf & "            <div class=""clear"">" & vbCrLf & "            </div>" & vbCrLf & "        </div>" & vbCrLf & "        <!--middle_box-->" & vbCrLf & "    </div>" & vbCrLf & "    <!--main_-->" & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf & vbCrLf))
    End Sub

#End Region
End Class
End Namespace
