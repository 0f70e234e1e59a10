Imports Agenda.Entidades

Public Class ContactoPruebas

    ''' <summary>
    ''' Both parts give "Apellido, Nombre". A part that is whitespace only is dropped together with
    ''' the comma, and two blank parts give "".
    ''' </summary>
    <Theory>
    <InlineData("Ruiz", "Ana", "Ruiz, Ana")>
    <InlineData("Ruiz", " ", "Ruiz")>
    <InlineData("  ", "Ana", "Ana")>
    <InlineData("", " ", "")>
    Public Sub ToStringDaApellidoYNombreOLoQueNoEsteEnBlanco(ByVal apellido As String, ByVal nombre As String, ByVal esperado As String)
        Dim item As New Contacto With {.Apellido = apellido, .Nombre = nombre}
        Assert.Equal(esperado, item.ToString())
    End Sub

End Class
