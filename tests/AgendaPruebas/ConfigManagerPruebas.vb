Imports System.Configuration
Imports Agenda.Configuracion

Public Class ConfigManagerPruebas

    <Fact>
    Public Sub GetValueLeeElConfigDelPrograma()
        ' GetValue gives the same value as AppSettings for this process's own .config. That value
        ' is expected to point at 127.0.0.1.
        Assert.Equal(ConfigurationManager.AppSettings("DefaultCnnString"), ConfigManager.GetValue("DefaultCnnString"))
        Assert.StartsWith("Data Source=127.0.0.1,", ConfigManager.GetValue("DefaultCnnString"))
    End Sub

    <Fact>
    Public Sub GetValueDeUnaClaveQueNoEstaNombraLaClave()
        ' A missing key raises KeyNotFoundException, and the message contains the key.
        Dim ex = Assert.Throws(Of KeyNotFoundException)(Function() ConfigManager.GetValue("ClaveInexistente"))
        Assert.Contains("ClaveInexistente", ex.Message)
    End Sub

End Class
