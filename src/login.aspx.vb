Imports System
Imports System.Web.Security
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports MelleLio.WsHelpDesk.Proxy
Imports System.Data
Imports System.Configuration
Imports System.Text

Imports Session_helper = Pelravia.Bank.SessionHelper

Imports Pelravia.Bank
Imports Pelravia.Practices.EnterpriseLibrary.Data


Partial Public Class Login
    Inherits System.Web.UI.Page

    Private Admin_UserId As Integer = 0
    ''' <summary>
    ''' Runs on every request. It wires the client-side login script to the button, checks the
    ''' service configuration and sets the page title. Only on the first GET does it reset the
    ''' session, load branding and theme, and show connection and message info. On postbacks it can
    ''' log request sizes, and it always finishes by focusing the account field.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The browser runs onLogin() before the button posts back, so any client-side preparation
        ' happens ahead of btnSubmit_Click.
        btnSubmit.Attributes.Add("onclick", "onLogin()")

        uxPassword.Controls.Clear()

        'call service assembly for config initialization
        Dim clt As New MelleLio.WsHelpDesk.Proxy.AppConfigClient
        Dim message As String = clt.CheckConfiguration()
        clt.Close()

        ' When the CompanyName setting is absent, the heading falls back to Internet Banking. In
        ' both cases the same text, with its leading space, feeds the title and the login caption.
        If (Not ConfigurationManager.AppSettings("CompanyName") Is Nothing) Then
            uxCompanyName.Text = " " + ConfigurationManager.AppSettings("CompanyName")
            Me.Title = uxCompanyName.Text
            uxLoginCompanyName.Text = "Login to " + uxCompanyName.Text
        Else
            uxCompanyName.Text = " Internet Banking"
            Me.Title = uxCompanyName.Text
            uxLoginCompanyName.Text = "Login to " + uxCompanyName.Text
        End If


        ' The session reset and info panel run only on the initial GET. A postback from the login
        ' button must keep the session that btnSubmit_Click then clears and refills.
        If Not Me.Page.IsPostBack Then
            'give up the session the browser brought, so that the login gets a session id the server issues
            Session.Abandon()
            ' Writes an empty session cookie to the response, so the browser stops sending the
            ' abandoned id on the next request.
            Response.Cookies.Add(New HttpCookie("ASP.NET_SessionId", ""))

            Dim proxy = New AppGlobalClient
            Me.lblPoweredBy.Text = proxy.GetPoweredBy()
            proxy.Close()

            Dim dsData As DataSet
            Dim clientService As New AuthenticationClient
            dsData = clientService.getThemeDetails
            clientService.Close()
            ' The theme is stored only when the service returns at least one table with a row.
            ' Otherwise Session("Theme") stays unset.
            If (dsData.Tables.Count > 0 AndAlso dsData.Tables(0).Rows.Count > 0) Then
                Session("Theme") = dsData.Tables(0).Rows(0)("ThemeName").ToString()
            End If
            If Not IsPostBack Then
                If Not String.IsNullOrEmpty(Session("Theme")) Then
                    dynamicStyleSheet.Href = "css\StyleSheet.css"
                Else
                    dynamicStyleSheet.Href = "css\StyleSheet.css"
                End If

            End If

            Try
                ' Redirects from other pages can pass an error text in erStr. HtmlEncode makes it
                ' display as literal text, not markup.
                If Not Request("erStr") Is Nothing Then
                    uxMessageInfo.Visible = True
                    uxMessageInfo.Text = Server.HtmlEncode(Request("erStr"))
                End If

                Dim cstring As String

                If Not String.IsNullOrEmpty(ConfigManager.ConnectionStringName) Then
                    uxSecureInfo.Text = "currently connected to: " + ConfigManager.ConnectionStringName.ToLower()
                End If


                ' SqlConnectionStringBuilder splits the stored connection string so only server
                ' and database appear. For example, Data Source=srv01;Initial Catalog=BankDb is
                ' shown as branch: srv01@BankDb.
                If ConfigurationManager.ConnectionStrings(ConfigManager.ConnectionStringName) IsNot Nothing Then
                    cstring = ConfigurationManager.ConnectionStrings(ConfigManager.ConnectionStringName).ConnectionString
                    uxSecureInfo.Text = uxSecureInfo.Text + "<br/>" + "branch: " + New SqlClient.SqlConnectionStringBuilder(cstring).DataSource & "@" & New SqlClient.SqlConnectionStringBuilder(cstring).InitialCatalog
                End If

                If ConfigurationManager.ConnectionStrings("BankHoConnectionString") IsNot Nothing Then 'for showing the HO value along with the branch
                    cstring = ConfigurationManager.ConnectionStrings("BankHoConnectionString").ConnectionString
                    uxSecureInfo.Text = uxSecureInfo.Text + "<br/>" + "ho: " + New SqlClient.SqlConnectionStringBuilder(cstring).DataSource & "@" & New SqlClient.SqlConnectionStringBuilder(cstring).InitialCatalog
                End If
            Catch ex As Exception
                ' Any failure while reading or parsing these settings is shown in the info panel
                ' instead of stopping the page load.
                uxSecureInfo.Text = uxSecureInfo.Text & "<br/>" & ex.Message
            End Try

            If (Not String.IsNullOrEmpty(Request("reason"))) Then
                uxSecureInfo.Text = uxSecureInfo.Text & "<br/>" & Server.HtmlEncode(Request("reason"))
            End If
        End If

        ' On postbacks where the bytes_transfer setting is present and converts to True, one line
        ' is added to bytes_transfer.log per request: the time, the request body length and the
        ' path.
        If Me.Page.IsPostBack AndAlso Not String.IsNullOrEmpty(System.Configuration.ConfigurationSettings.AppSettings.Get("bytes_transfer")) AndAlso CBool(System.Configuration.ConfigurationSettings.AppSettings.Get("bytes_transfer")) Then
            Try
                Dim strlogcontent = String.Format("{0} {1} : {2} {3}", Now.ToString(), Request.ContentLength, Request.Path, vbCrLf)
                System.IO.File.AppendAllText(Server.MapPath("~/bytes_transfer.log"), strlogcontent)
            Catch ex As Exception
                ' A failed log write is shown in the info panel and does not block the login.
                uxSecureInfo.Text = uxSecureInfo.Text & "<br/>" & ex.Message
            End Try
        End If
        uxAccountNumber.Focus()
    End Sub

    ''' <summary>
    ''' Clears the session and builds an XML description of the request. It sends that with the
    ''' trimmed credentials to the authentication service, then fills the session from the returned
    ''' tables and redirects by user type and password state. Any exception, including a missing
    ''' table or row, ends in the Catch, which clears the inputs and shows the message.
    ''' </summary>
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim userLastLogInTime As DateTime
        Dim IsNeverChangedPwd As Boolean

        Dim ds As New DataSet
        Dim dstheme As DataSet

        Try

            ' Clears values left by an earlier attempt in the same session before the new login
            ' refills them.
            Session.Clear()
            Dim clientThemeService As New AuthenticationClient
            dstheme = clientThemeService.getThemeDetails
            clientThemeService.Close()
            If (dstheme.Tables.Count > 0 AndAlso dstheme.Tables(0).Rows.Count > 0) Then
                Session("Theme") = dstheme.Tables(0).Rows(0)("ThemeName").ToString()
            End If

            ' The loginInfo XML carries an empty Mac element and one element per non-empty server
            ' variable.
            Dim loginInfoStr As New System.Text.StringBuilder
            loginInfoStr.Append("<loginInfo>")
            loginInfoStr.AppendFormat("<{0}>{1}</{0}>", "Mac", "")

            Dim extendedColl As List(Of String) = New List(Of String)
            ' These three aggregate variables are skipped because their content would repeat the
            ' individual variables added below.
            extendedColl.AddRange(New String() {"ALL_RAW", "ALL_HTTP", "HTTP_ACCEPT"})
            For i = 0 To Request.ServerVariables.AllKeys.GetUpperBound(0)
                If Not extendedColl.Contains(Request.ServerVariables.AllKeys(i)) Then
                    If Not String.IsNullOrEmpty(Request.ServerVariables(i)) Then
                        ' XmlConvert.EncodeName turns each variable name into a valid element
                        ' name, and SecurityElement.Escape escapes &, <, >, quotes and apostrophes
                        ' in the value. The result is well-formed XML even with unusual header
                        ' content.
                        loginInfoStr.AppendFormat("<{0}>{1}</{0}>", System.Xml.XmlConvert.EncodeName(Request.ServerVariables.AllKeys(i)), System.Security.SecurityElement.Escape(Request.ServerVariables(i)))
                    End If

                End If
            Next

            extendedColl = Nothing

            loginInfoStr.Append("</loginInfo>")

            Dim dtTable As New DataTable("AuthTable")
            Dim authDS As New DataSet
            Dim clientLoginService As New AuthenticationClient
            ' Both credentials are trimmed before sending, so surrounding spaces never count. The
            ' current SessionID goes with them.
            authDS = clientLoginService.Authenticate(uxAccountNumber.Text.Trim(), uxPassword.Text.Trim(), Session.SessionID, loginInfoStr.ToString())
            clientLoginService.Close()

            dtTable = authDS.Tables("AuthDataTable")
            ' Everything below reads row 0 of AuthDataTable. If that table or row is missing, the
            ' exception goes to the Catch and the user sees its message.
            Session_helper.LoggedInClientId = dtTable.Rows(0)("clientid")

            '------------------------------------------------------for storing the login user
            Session_helper.User = New BussinessUser()
            Session_helper.User.LoginName = dtTable.Rows(0)("LoginName")
            Session_helper.User.UserId = dtTable.Rows(0)("userId")
            Session_helper.User.OrgElementId = dtTable.Rows(0)("OrgElementId")
            Session_helper.BranchConnectionStringName = dtTable.Rows(0)("BranchConnectionStringName")
            IsNeverChangedPwd = CBool(dtTable.Rows(0)("IsNeverChangedPwd"))
            Dim IsMultiLoginUser As Boolean = CBool(dtTable.Rows(0)("IsMultiLoginUser"))

            '-----------------------------------------------------------------------------
            If dtTable.Rows(0)("userLastLogInTime").ToString() = "" Then
                userLastLogInTime = Format(DateTime.Now, "dd/MMM/yyyy HH:mm:ss zzz")
            Else
                Try
                    ' An unparsable stored time falls back to the current time, so a bad value
                    ' never blocks the login.
                    userLastLogInTime = Format(Convert.ToDateTime(dtTable.Rows(0)("userLastLogInTime").ToString()), "dd/MMM/yyyy HH:mm:ss zzz")
                Catch ex As Exception
                    userLastLogInTime = Format(DateTime.Now, "dd/MMM/yyyy HH:mm:ss zzz")
                End Try
                ' Session("userlogtime") is set only when a stored time exists. On a first login
                ' with an empty value it stays unset, while UserLastLogInTime is always set.
                Session("userlogtime") = userLastLogInTime
            End If

            Session_helper.UserLastLogInTime = userLastLogInTime
            '----------------------------------------------------------------------------------

            Session_helper.isNaverChangeLoginName = dtTable.Rows(0)("isNaverChangeLoginName")
            ' Tables(1) is read by index. If the result has fewer tables, the exception is handled
            ' by the Catch like any other login failure.
            If Not authDS.Tables(1) Is Nothing AndAlso authDS.Tables(1).Rows.Count > 0 Then
                Session.Add("IS_TRANPASSWORD_REQUIRED", authDS.Tables(1).Rows(0)(0).ToString())
            Else
                Session.Add("IS_TRANPASSWORD_REQUIRED", 0)
            End If

            'AUTHENTICATE ADMIN USER
            If (Admin_UserId = Session_helper.User.UserId) Then
                ' Reached when the logged-in user id equals Admin_UserId, which nothing in this
                ' class changes from 0. Passing True ends the response here, so no later step
                ' runs.
                Session.Add("Admin_UserId", Admin_UserId)
                Response.Redirect("~/AdminDetails.aspx", True)
            End If


            If (Not authDS.Tables("ProfilePassword") Is Nothing AndAlso authDS.Tables("ProfilePassword").Rows.Count > 0) Then
                Session_helper.IsProfilePasswordRequired = CBool(authDS.Tables("ProfilePassword").Rows(0)("ProfilePassRequired"))
            Else
                Session_helper.IsProfilePasswordRequired = False
            End If

            If IsMultiLoginUser Then
                ' Passing False does not end the response, so the Return is what stops the
                ' single-profile steps below from running.
                Response.Redirect("ProfileSelection.aspx", False)
                Return
            Else
                ' Tables(2) must carry ParentLoginId. It is passed with the user id to fetch the
                ' accounts and menus kept in HelpDesk_AccountList.
                Session("ParentLoginId") = authDS.Tables(2).Rows(0)("ParentLoginId")
                Dim clientAccountsService As New AuthenticationClient
                ds = clientAccountsService.GetHdAccountsAndMenus(Session_helper.User.UserId, Session("ParentLoginId"))
                clientAccountsService.Close()

                Session("HelpDesk_AccountList") = ds

                ' Host and menu defaults are checked only when Tables(1) has rows. Each missing
                ' value redirects to Error.aspx with True, so the first gap found stops the
                ' remaining checks.
                If ds.Tables(1).Rows.Count > 0 Then

                    If (Not IsDBNull(ds.Tables("Host").Rows(0)("HostAccountId"))) Then
                        Session.Add("HelpDesk_AccountId", ds.Tables("Host").Rows(0)("HostAccountId"))
                        Session.Add("HostConnectionString", ds.Tables("Host").Rows(0)("HostConnectionString"))
                    Else
                        Response.Redirect("~/Error.aspx?id=" & Server.UrlEncode("Please configure the Host Account ") & "", True)
                    End If

                    If (Not IsDBNull(ds.Tables("Host").Rows(0)("HostAccountTypeCode"))) Then
                        Session.Add("HelpDesk_AccountTypeCode", ds.Tables("Host").Rows(0)("HostAccountTypeCode"))
                    Else
                        Response.Redirect("~/Error.aspx?id=" & Server.UrlEncode("Please configure the Host Account Type Code") & "", True)
                    End If
                    If (Not IsDBNull(ds.Tables("Host").Rows(0)("HostAccountId"))) Then
                        Session.Add("HelpDesk_HostAccountId", ds.Tables("Host").Rows(0)("HostAccountId"))
                    Else
                        Response.Redirect("~/Error.aspx?id=" & Server.UrlEncode("Please configure the Host Account ") & "", True)
                    End If

                    If (Not IsDBNull(ds.Tables("MenuDefault").Rows(0)("defaultParentMenuId"))) Then
                        Session.Add("HelpDesk_ActiveParentMenuId", ds.Tables("MenuDefault").Rows(0)("defaultParentMenuId"))
                    Else
                        Response.Redirect("~/Error.aspx?id=" & Server.UrlEncode("Please configure the Default Parent Menu") & "", True)
                    End If

                    If (Not IsDBNull(ds.Tables("MenuDefault").Rows(0)("defaultChildMenuId"))) Then
                        Session.Add("HelpDesk_ActiveChildMenuId", ds.Tables("MenuDefault").Rows(0)("defaultChildMenuId"))
                    Else
                        Response.Redirect("~/Error.aspx?id=" & Server.UrlEncode("Please configure the Default Child Menu") & "", True)
                    End If
                    ' The selected account starts at the user's own org element.
                    Session_helper.SelectedAccountOrgElementId = Session_helper.User.OrgElementId
                End If

                ' A user who never changed the password is sent to the first-login change page
                ' with the policy flag set. Others go on to their accounts.
                If (IsNeverChangedPwd) Then
                    Session("Isforgotpassword") = 1
                    Session.Add("HelpDesk_LoginPolicyFailed", True)
                    Response.Redirect("ChangePassword_FirstLogin.aspx")

                Else
                    Session("Isforgotpassword") = 0
                    If (IsMultiLoginUser) Then
                        Response.Redirect("ProfileSelection.aspx", False)
                    Else
                        Response.Redirect("AccountDetails.aspx")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Both inputs are emptied so a failed attempt does not leave the password in the
            ' posted form.
            uxAccountNumber.Text = Nothing
            uxPassword.Text = Nothing
            uxMessageInfo.Visible = True
            uxMessageInfo.Text = ex.Message
        Finally
            ds = Nothing
        End Try
    End Sub

    Protected Sub uxforgetPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles uxforgetPassword.Click
        ' True ends the response at once, so nothing else on this page runs for the request.
        Response.Redirect("~/ForgotPassword.aspx", True)
    End Sub
End Class
