' Builds the program's data folder path under common application data, and a SQL Server connection
' string filled from the shared App configuration. Reading App.Configuration runs App's shared
' constructor first, so the configuration is loaded before its values are used.
Imports System.IO

Module DatabaseSettings

    Public Function GetDataFolderPath() As String

        ' The Static local caches the computed path, so it is built only on the first call and
        ' later calls return the same string.
        Static dataFolder As String = Nothing
        If dataFolder Is Nothing Then
            dataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            dataFolder = Path.Combine(dataFolder, My.Application.Info.CompanyName.Trim() & "\")
            dataFolder = Path.Combine(dataFolder, My.Application.Info.ProductName.Trim() & "\")
        End If
        Return dataFolder

    End Function

    Friend Function GetConnectionString() As String

        Return GetConnectionString(App.Configuration.SQLDataSource, App.Configuration.SQLInitialCatalog,
                                   App.Configuration.SQLIntegratedSecurity,
                                   App.Configuration.SQLUser, App.Configuration.SQLPassword)

    End Function

    Private Function GetConnectionString(db_server As String, db_name As String, db_winauth As Boolean, db_userid As String, db_password As String) As String

        Dim sqlBuilder As New SqlClient.SqlConnectionStringBuilder()
        sqlBuilder.ApplicationName = My.Application.Info.ProductName
        ' Connection attempts give up after 5 seconds instead of the builder's 15-second default.
        sqlBuilder.ConnectTimeout = 5
        sqlBuilder.InitialCatalog = db_name
        sqlBuilder.DataSource = db_server

        If db_winauth Then
            sqlBuilder.IntegratedSecurity = db_winauth
        Else
            sqlBuilder.IntegratedSecurity = db_winauth
            sqlBuilder.UserID = db_userid
            sqlBuilder.Password = db_password
        End If
        Return sqlBuilder.ConnectionString

    End Function

End Module
