Imports System.Configuration
Imports System.Web
Imports System.IO

Public Class ConfigManager

    ''' <summary>
    ''' Cargar el archivo de configuración
    ''' </summary>
    ''' <returns>Archivo de configuración</returns>
    Private Shared Function GetConfiguration() As Configuration
        Dim Config As Configuration
        Dim FilePath As String

        ' HttpContext.Current exists only on a web request thread, so any other caller reads the
        ' executable's configuration file.
        If HttpContext.Current Is Nothing Then
            FilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AppDomain.CurrentDomain.FriendlyName)
            Config = ConfigurationManager.OpenExeConfiguration(FilePath)
        Else
            ' The application's virtual root, so its root web.config is opened.
            FilePath = HttpContext.Current.Request.ApplicationPath
            Config = Web.Configuration.WebConfigurationManager.OpenWebConfiguration(FilePath)
        End If

        Return Config
    End Function

    ''' <summary>
    ''' Cargar un valor de configuración
    ''' </summary>
    ''' <param name="Key">Key donde se encuentra el valor de configuración</param>
    ''' <returns>El valor de configuración</returns>
    Public Shared Function GetValue(ByVal Key As String) As String
        Dim Config As Configuration

        Try
            Config = GetConfiguration()

            Try
                ' An absent key yields Nothing here, so reading Value throws; that error becomes a
                ' KeyNotFoundException naming the key.
                Return Config.AppSettings.Settings(Key).Value
            Catch ex As Exception
                Throw New KeyNotFoundException(String.Format("Error: la clave '{0}' no existe en el archivo de configuración.", Key), ex)
            End Try
        Finally
            Config = Nothing
        End Try
    End Function

End Class
