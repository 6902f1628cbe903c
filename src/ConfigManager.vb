Namespace Pelravia.Practices.EnterpriseLibrary.Data

    Public Class ConfigManager
        ' The name of the connection string in use, from the ConnectionStringName setting in Web.config.
        Public Shared ReadOnly Property ConnectionStringName As String
            Get
                Return ConfigurationManager.AppSettings("ConnectionStringName")
            End Get
        End Property
    End Class

End Namespace
