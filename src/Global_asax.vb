Namespace ASP
    ''' <summary>
    ''' Adds no members of its own to HttpApplication.
    ''' </summary>
    Public Class Global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
