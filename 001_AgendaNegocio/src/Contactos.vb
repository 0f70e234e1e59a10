Imports Agenda.Entidades
''' <summary>
''' Uses the same per-call pattern as Citas: a new Datos.Contactos for every call, with none
''' kept between calls.
''' </summary>
Public Class Contactos

    ''' <summary>
    ''' Registra un contacto nuevo en el sistema.
    ''' </summary>
    ''' <param name="item">Objeto de tipo <see cref="Agenda.Entidades.Contacto">Agenda.Entidades.Contacto</see> con los datos del nuevo contacto.</param>
    ''' <returns>Identificador del contacto dentro de sistema, es utilizado para búsquedas
    ''' posteriores del mismo.</returns>
    ''' <remarks>El Id del contacto, no es un identificador editable. Si desea almacenar un identificador
    ''' del cliente que sea significativo puede usar el campo Extra que es una cadena de caracteres editable.</remarks>
    Public Function Add(ByVal item As Agenda.Entidades.Contacto) As Integer
        ' Declared before Try so that Finally can clear it even when the constructor throws.
        Dim metodo As Datos.Contactos
        Try
            metodo = New Datos.Contactos
            ' The returned value is read before Finally runs, so clearing metodo cannot change
            ' it.
            Return metodo.Add(item)
        Finally
            ' This only drops the local reference. Exceptions from the data layer are not
            ' caught and reach the caller.
            metodo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Actualiza los datos de un contacto ya existente en el sistema.
    ''' </summary>
    ''' <param name="item">Objeto de tipo <see cref="Agenda.Entidades.Contacto">Agenda.Entidades.Contacto</see> con los datos del contacto nueva.</param>
    ''' <remarks>Para indicar que registro será afectado, el Id del contacto debe coincidir con el objeto parámetro.</remarks>
    Public Sub Update(ByVal item As Agenda.Entidades.Contacto)
        Dim metodo As Datos.Contactos
        Try
            metodo = New Datos.Contactos
            ' Only item is passed on, with no separate Id argument.
            metodo.Update(item)
        Finally
            metodo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Elimina un contacto de la Agenda.
    ''' </summary>
    ''' <param name="Id">Identificador del contacto elminado.</param>
    Public Sub Delete(ByVal Id As Integer)
        Dim metodo As Datos.Contactos
        Try
            metodo = New Datos.Contactos
            metodo.Delete(Id)
        Finally
            metodo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Devuelve el contacto (único) que se pide.
    ''' </summary>
    ''' <param name="Id">Identifica al cliente buscado.</param>
    ''' <returns>
    ''' Objeto de tipo <see cref="Agenda.Entidades.Contactos">Agenda.Entidades.Contactos</see> con el contacto encontrado.
    ''' </returns>
    Public Function GetOne(ByVal Id As Integer) As Agenda.Entidades.Contactos
        Dim metodo As Datos.Contactos
        Try
            metodo = New Datos.Contactos
            Return metodo.GetOne(Id)
        Finally
            metodo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Devuelve todos los contactos de la agenda.
    ''' </summary>
    ''' <returns>
    ''' Objeto de tipo <see cref="Agenda.Entidades.Contactos">Agenda.Entidades.Contactos</see> con todos los contactos
    ''' </returns>
    Public Function GetAll() As Agenda.Entidades.Contactos
        Dim metodo As Datos.Contactos
        Try
            metodo = New Datos.Contactos
            ' No filter is passed, so the data layer alone decides what comes back.
            Return metodo.GetAll
        Finally
            metodo = Nothing
        End Try
    End Function
End Class
