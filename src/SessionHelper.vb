Namespace Pelravia.Bank

    ' The logged-in user's details, kept in the ASP.NET session under each property's name.
    Public Class SessionHelper
        ''' <summary>
        ''' HttpContext.Current is Nothing outside a request, so every property here can only be
        ''' used while a request with session state is running.
        ''' </summary>
        Private Shared ReadOnly Property Session As SessionState.HttpSessionState
            Get
                Return HttpContext.Current.Session
            End Get
        End Property

        Public Shared Property LoggedInClientId As Integer
            Get
                ' An unset key gives Nothing, which converts to 0 here; the Boolean properties
                ' likewise read False and the Date one #1/1/0001# until first set.
                Return Session("LoggedInClientId")
            End Get
            Set(value As Integer)
                ' Each setter writes the session entry under the same key its getter reads, so the
                ' two strings must stay identical.
                Session("LoggedInClientId") = value
            End Set
        End Property

        Public Shared Property User As BussinessUser
            Get
                ' Nothing until a user has been stored; BranchConnectionStringName likewise
                ' returns Nothing while unset.
                Return Session("User")
            End Get
            Set(value As BussinessUser)
                Session("User") = value
            End Set
        End Property

        Public Shared Property BranchConnectionStringName As String
            Get
                Return Session("BranchConnectionStringName")
            End Get
            Set(value As String)
                Session("BranchConnectionStringName") = value
            End Set
        End Property

        Public Shared Property UserLastLogInTime As Date
            Get
                Return Session("UserLastLogInTime")
            End Get
            Set(value As Date)
                Session("UserLastLogInTime") = value
            End Set
        End Property

        Public Shared Property isNaverChangeLoginName As Boolean
            Get
                Return Session("isNaverChangeLoginName")
            End Get
            Set(value As Boolean)
                Session("isNaverChangeLoginName") = value
            End Set
        End Property

        Public Shared Property IsProfilePasswordRequired As Boolean
            Get
                Return Session("IsProfilePasswordRequired")
            End Get
            Set(value As Boolean)
                Session("IsProfilePasswordRequired") = value
            End Set
        End Property

        Public Shared Property SelectedAccountOrgElementId As Integer
            Get
                Return Session("SelectedAccountOrgElementId")
            End Get
            Set(value As Integer)
                Session("SelectedAccountOrgElementId") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the login details kept as one object under the User session key.
    ''' </summary>
    Public Class BussinessUser
        Public Property LoginName As String
        Public Property UserId As Integer
        Public Property OrgElementId As Integer
    End Class

End Namespace
