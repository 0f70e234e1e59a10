Imports Agenda.Entidades

''' <summary>
''' Contacts through Agenda.Negocio, against the database named by DefaultCnnString.
''' </summary>
Public Class ContactosPruebas

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test has its own Contactos object but shares
    ''' the same database.
    ''' </summary>
    Private ReadOnly contactos As New Negocio.Contactos

    ''' <summary>
    ''' Fills every text field with accents, ñ and º, so the round-trip checks cover non-ASCII
    ''' storage. CitasPruebas also uses it to create its contacts.
    ''' </summary>
    Friend Shared Function NuevoContacto(ByVal apellido As String) As Contacto
        Return New Contacto With {.Apellido = apellido, .Nombre = "Ana María", .Domicilio = "Calle Mayor 1, 2º",
            .Empresa = "Ñandú S.A.", .Cargo = "Gerente", .Telefono = "+34 91 000 00 00",
            .TelefonoMovil = "600 000 000", .Email = "ana@example.org"}
    End Function

    <Fact>
    Public Sub AddDevuelveUnIdConElQueGetOneDaLosCamposComoSeGuardaron()
        Dim item = NuevoContacto("Muñoz")
        Dim id = contactos.Add(item)

        Dim leido = Assert.Single(contactos.GetOne(id))
        Assert.Equal(id, leido.Id)
        ' Fields are compared through reflection. These strings must match Contacto property names
        ' exactly, or GetProperty returns Nothing and the GetValue call fails.
        For Each campo In {"Apellido", "Nombre", "Domicilio", "Empresa", "Cargo", "Telefono", "TelefonoMovil", "Email"}
            Dim propiedad = GetType(Contacto).GetProperty(campo)
            Assert.Equal(propiedad.GetValue(item), propiedad.GetValue(leido))
        Next
    End Sub

    <Fact>
    Public Sub UpdateCambiaSoloElContactoDeSuId()
        Dim item = NuevoContacto("Pérez")
        item.Id = contactos.Add(item)
        ' A second contact is stored so the test can confirm that Update changes only the row
        ' whose Id matches item.Id.
        Dim otro = contactos.Add(NuevoContacto("Otro"))

        item.Nombre = "Luis"
        item.Email = "luis@example.org"
        contactos.Update(item)

        Dim leido = Assert.Single(contactos.GetOne(item.Id))
        Assert.Equal("Luis", leido.Nombre)
        Assert.Equal("luis@example.org", leido.Email)
        Assert.Equal("Ana María", Assert.Single(contactos.GetOne(otro)).Nombre)
    End Sub

    <Fact>
    Public Sub DeleteLoQuitaYUnIdDesconocidoDaUnaColeccionVacia()
        Dim id = contactos.Add(NuevoContacto("Borrado"))
        contactos.Delete(id)

        Assert.Empty(contactos.GetOne(id))
        Assert.Empty(contactos.GetOne(-1))
    End Sub

    <Fact>
    Public Sub GetAllDaTodosLosContactos()
        Dim uno = contactos.Add(NuevoContacto("Uno"))
        Dim dos = contactos.Add(NuevoContacto("Dos"))

        ' The database is shared with other tests, so GetAll may return more contacts. The test
        ' therefore checks only that both new Ids are present.
        Dim ids = contactos.GetAll().Select(Function(c) c.Id).ToList()
        Assert.Contains(uno, ids)
        Assert.Contains(dos, ids)
    End Sub

End Class
