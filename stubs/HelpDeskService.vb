' Stand-in for the help-desk service: the proxy clients the login page calls, answering from
' HelpDeskData.xml in the site's bin folder instead of the bank's web service.

Namespace MelleLio.WsHelpDesk.Proxy

    Friend Module HelpDeskData
        Function Load() As DataSet
            Dim data As New DataSet
            data.ReadXml(IO.Path.Combine(HttpRuntime.BinDirectory, "HelpDeskData.xml"))
            Return data
        End Function

        ' The rows of a table whose column holds the value, in a table of their own.
        Function RowsOf(table As DataTable, column As String, value As Object) As DataTable
            Dim result = table.Clone()
            For Each row As DataRow In table.Rows
                If row(column).ToString() = value.ToString() Then result.ImportRow(row)
            Next
            Return result
        End Function
    End Module

    Public Class AppConfigClient
        Public Function CheckConfiguration() As String
            Return "Help-desk data loaded: " & Load().Tables.Count & " tables"
        End Function

        Public Sub Close()
        End Sub
    End Class

    Public Class AppGlobalClient
        Public Function GetPoweredBy() As String
            Return Load().Tables("Service").Rows(0)("PoweredBy").ToString()
        End Function

        Public Sub Close()
        End Sub
    End Class

    Public Class AuthenticationClient
        Public Function getThemeDetails() As DataSet
            Dim result As New DataSet
            result.Tables.Add(New DataView(Load().Tables("Service")).ToTable("Theme", False, "ThemeName"))
            Return result
        End Function

        Public Function Authenticate(loginName As String, password As String, sessionId As String, loginInfo As String) As DataSet
            Call New Xml.XmlDocument().LoadXml(loginInfo) ' the login info comes as an XML document
            Dim user = RowsOf(Load().Tables("AuthDataTable"), "LoginName", loginName)
            If user.Rows.Count = 0 OrElse user.Rows(0)("Password").ToString() <> password Then
                Throw New ApplicationException("Invalid account number or password.")
            End If
            Dim view As New DataView(user)
            Dim result As New DataSet
            result.Tables.Add(view.ToTable("AuthDataTable", False, "clientid", "LoginName", "userId", "OrgElementId",
                "BranchConnectionStringName", "IsNeverChangedPwd", "IsMultiLoginUser", "userLastLogInTime", "isNaverChangeLoginName"))
            result.Tables.Add(view.ToTable("TranPassword", False, "IsTranPasswordRequired"))
            result.Tables.Add(view.ToTable("ParentLogin", False, "ParentLoginId"))
            result.Tables.Add(view.ToTable("ProfilePassword", False, "ProfilePassRequired"))
            Return result
        End Function

        Public Function GetHdAccountsAndMenus(userId As Object, parentLoginId As Object) As DataSet
            Dim data = Load()
            Dim result As New DataSet
            For Each name In {"MenuDefault", "Account", "Host"}
                result.Tables.Add(RowsOf(data.Tables(name), "userId", userId))
            Next
            Return result
        End Function

        Public Sub Close()
        End Sub
    End Class

End Namespace
