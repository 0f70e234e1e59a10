Imports Agenda.Entidades

''' <summary>
''' Appointments through Agenda.Negocio, each test on a contact of its own.
''' </summary>
Public Class CitasPruebas

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so every test gets its own Citas
    ''' and its own contact.
    ''' </summary>
    Private ReadOnly citas As New Negocio.Citas
    ''' <summary>
    ''' A fresh contact is stored for each test instance. Appointment listings by contact therefore
    ''' see only what that test added.
    ''' </summary>
    Private ReadOnly idContacto As Integer = New Negocio.Contactos().Add(ContactosPruebas.NuevoContacto("Citas"))

    ''' <summary>
    ''' Every appointment built here belongs to this instance's contact and has the topic
    ''' "Presupuesto". Estado and ResultadoReunion stay at their defaults unless the test sets them.
    ''' </summary>
    Private Function NuevaCita(ByVal fecha As Date) As Cita
        Return New Cita With {.IdContacto = idContacto, .Tema = "Presupuesto", .Fecha = fecha}
    End Function

    ''' <summary>
    ''' Keeps the order in which the collection returns its items, so comparing against an array
    ''' also checks that order.
    ''' </summary>
    Private Function Ids(ByVal lista As Citas) As List(Of Integer)
        Return lista.Select(Function(c) c.Id).ToList()
    End Function

    <Fact>
    Public Sub AddDevuelveUnIdConElQueGetOneDaLaCitaComoSeGuardo()
        ' The time includes seconds (10:30:15), so the check below shows that Fecha is read back
        ' to the second.
        Dim item = NuevaCita(New Date(2026, 3, 14, 10, 30, 15))
        item.Estado = Cita.EstadoCita.Asistida
        item.ResultadoReunion = "Acuerdo firmado"
        Dim id = citas.Add(item)

        Dim leida = Assert.Single(citas.GetOne(id))
        Assert.Equal(id, leida.Id)
        Assert.Equal(idContacto, leida.IdContacto)
        Assert.Equal("Presupuesto", leida.Tema)
        Assert.Equal(item.Fecha, leida.Fecha)
        Assert.Equal(Cita.EstadoCita.Asistida, leida.Estado)
        Assert.Equal("Acuerdo firmado", leida.ResultadoReunion)

        Dim sinResultado = NuevaCita(New Date(2026, 3, 15))
        sinResultado.ResultadoReunion = Nothing
        ' A Nothing result stored by Add is read back as an empty string, not Nothing.
        Assert.Equal("", Assert.Single(citas.GetOne(citas.Add(sinResultado))).ResultadoReunion)
    End Sub

    <Fact>
    Public Sub UpdateCambiaTemaFechaEstadoYResultado()
        Dim item = NuevaCita(New Date(2026, 3, 14, 9, 0, 0))
        item.Id = citas.Add(item)

        item.Tema = "Cierre"
        item.Fecha = New Date(2026, 3, 20, 17, 45, 0)
        item.Estado = Cita.EstadoCita.Cancelada
        item.ResultadoReunion = "Aplazada"
        citas.Update(item)

        Dim leida = Assert.Single(citas.GetOne(item.Id))
        Assert.Equal("Cierre", leida.Tema)
        Assert.Equal(item.Fecha, leida.Fecha)
        Assert.Equal(Cita.EstadoCita.Cancelada, leida.Estado)
        Assert.Equal("Aplazada", leida.ResultadoReunion)

        ' Update likewise turns a Nothing result into an empty string when read back.
        item.ResultadoReunion = Nothing
        citas.Update(item)
        Assert.Equal("", Assert.Single(citas.GetOne(item.Id)).ResultadoReunion)
    End Sub

    <Fact>
    Public Sub DeleteLaQuitaYUnIdDesconocidoDaUnaColeccionVacia()
        Dim id = citas.Add(NuevaCita(New Date(2026, 3, 14)))
        citas.Delete(id)

        Assert.Empty(citas.GetOne(id))
        ' An Id with no stored appointment yields an empty collection rather than an exception.
        Assert.Empty(citas.GetOne(-1))
    End Sub

    <Fact>
    Public Sub GetAllDaSoloLasCitasDelContacto()
        Dim propia = citas.Add(NuevaCita(New Date(2026, 3, 14)))
        Dim ajena = NuevaCita(New Date(2026, 3, 14))
        ajena.IdContacto = New Negocio.Contactos().Add(ContactosPruebas.NuevoContacto("Ajeno"))
        citas.Add(ajena)

        ' The other contact's appointment has the same date, so only the IdContacto filter can
        ' keep it out.
        Assert.Equal({propia}, Ids(citas.GetAll(idContacto)))
    End Sub

    <Fact>
    Public Sub GetAllEntreFechasIncluyeAmbosLimites()
        Dim desde = New Date(2026, 5, 1, 8, 0, 0)
        Dim hasta = New Date(2026, 5, 31, 18, 0, 0)
        ' One minute before desde and one day after hasta sit just outside the range. An expected
        ' result of only primera and ultima shows that both limits are included.
        Dim antes = citas.Add(NuevaCita(desde.AddMinutes(-1)))
        Dim primera = citas.Add(NuevaCita(desde))
        Dim ultima = citas.Add(NuevaCita(hasta))
        Dim despues = citas.Add(NuevaCita(hasta.AddDays(1)))

        Assert.Equal({primera, ultima}, Ids(citas.GetAll(idContacto, desde, hasta)))
    End Sub

    <Fact>
    Public Sub AddParaUnContactoQueNoExisteLanzaSqlException()
        Dim item = NuevaCita(New Date(2026, 3, 14))
        item.IdContacto = -1

        ' An IdContacto of -1 makes the database reject the insert. The error arrives as
        ' SqlException.
        Assert.Throws(Of SqlClient.SqlException)(Function() citas.Add(item))
    End Sub

    <Fact>
    Public Sub DeleteDeUnContactoQuitaSusCitas()
        Dim id = citas.Add(NuevaCita(New Date(2026, 3, 14)))
        ' Call is needed because a Visual Basic statement cannot begin with New. Deleting the
        ' contact also removes its appointments, as the two checks below show.
        Call New Negocio.Contactos().Delete(idContacto)

        Assert.Empty(citas.GetOne(id))
        Assert.Empty(citas.GetAll(idContacto))
    End Sub

End Class
