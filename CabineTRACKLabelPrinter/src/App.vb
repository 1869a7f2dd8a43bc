' Holds the application configuration, loaded once when App is first used. If loading throws, the
' bad file is renamed to a timestamped backup, and a fresh configuration is created and
' initialized before the error is logged.
Imports System.IO
Imports RenleTro
Imports RenleTro.Logger
Imports Westwind.Utilities.Configuration

Public Class App

    Public Shared Configuration As AppConfig

    Shared Sub New()
        Configuration = AppConfig.CreateConfiguration()
        Try
            Configuration.Initialize()
        Catch ex As Exception
            Dim configFile As String = CType(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
            Dim configFolder As String = Path.GetDirectoryName(configFile)
            Dim backupFile As String
            backupFile = Path.Combine(configFolder, String.Format("{0}_{1}.bak", "AppConfig", DateTime.Now.ToString("yyyyMMddHHmmss")))
            ' Moving the file away lets the retry below build its configuration without the file
            ' that failed to load.
            File.Move(configFile, backupFile)
            Configuration = AppConfig.CreateConfiguration()
            Configuration.Initialize()
            Logger.Write(LogLevel.Fatal, "Error loading application configuration file, please correct issues and try again." & vbNewLine & vbNewLine & "{0}", ex)
            Logger.WaitForLogger()
        End Try

    End Sub

End Class
