Imports Agenda.Entidades

''' <summary>
''' A short tour of Agenda.Negocio: a contact, two appointments, a change and a listing by dates.
''' </summary>
Module Programa
    Sub Main()
        Dim contactos As New Negocio.Contactos
        Dim citas As New Negocio.Citas

        Dim contacto As New Contacto With {.Apellido = "Ruiz", .Nombre = "Ana", .Empresa = "Ruiz y Asociados"}
        ' Add returns the Id of the stored contact. It is copied back onto the object so that both
        ' appointments below can refer to it through IdContacto.
        contacto.Id = contactos.Add(contacto)
        Console.WriteLine("Contactos.Add: Id {0}", contacto.Id)

        Dim primera As New Cita With {.IdContacto = contacto.Id, .Tema = "Presentación", .Fecha = New Date(2026, 3, 10, 9, 30, 0)}
        ' The Id kept on primera is what Update later uses to find which stored appointment to
        ' change.
        primera.Id = citas.Add(primera)
        Console.WriteLine("Citas.Add: Id {0}", primera.Id)
        Dim segunda As New Cita With {.IdContacto = contacto.Id, .Tema = "Presupuesto", .Fecha = New Date(2026, 3, 17, 16, 0, 0)}
        segunda.Id = citas.Add(segunda)
        Console.WriteLine("Citas.Add: Id {0}", segunda.Id)

        primera.Estado = Cita.EstadoCita.Asistida
        primera.ResultadoReunion = "Pide un presupuesto"
        citas.Update(primera)
        Console.WriteLine("Citas.Update: Id {0}", primera.Id)

        ' GetOne returns a collection, and (0) takes its first item. Formatting it calls
        ' Contacto.ToString, which gives "Ruiz, Ana" by the cases in ContactoPruebas.
        Console.WriteLine("Citas.GetAll del 1 al 31 de marzo de 2026 de {0}:", contactos.GetOne(contacto.Id)(0))
        ' The tests show both dates of GetAll are inclusive, so the appointments on 10 and 17
        ' March are both listed.
        For Each cita In citas.GetAll(contacto.Id, New Date(2026, 3, 1), New Date(2026, 3, 31))
            Console.WriteLine("  {0} {1:yyyy-MM-dd HH:mm} {2} {3} {4}", cita.Id, cita.Fecha, cita.Tema, cita.Estado, cita.ResultadoReunion)
        Next
    End Sub
End Module
