Imports Agenda.Entidades
''' <summary>
''' Forwards every call to a new Datos.Citas instance created inside that call, and keeps no
''' instance between calls.
''' </summary>
Public Class Citas
    ''' <summary>
    ''' Registra una cita nueva en el sistema.
    ''' </summary>
    ''' <param name="item">Objeto de tipo <see cref="Agenda.Entidades.Cita">Agenda.Entidades.Cita</see> con los datos de la nueva cita.</param>
    ''' <returns>Identificador de la cita dentro de sistema, es utilizado para búsquedas
    ''' posteriores de la misma.</returns>
    ''' <remarks>El Id de la cita, no es un identificador editable. Si desea almacenar un identificador
    ''' de la cita que sea significativo puede usar el campo Extra que es una cadena de caracteres editable.</remarks>
    Public Function Add(ByVal item As Agenda.Entidades.Cita) As Integer
        ' Declared outside Try so that Finally can reach it. If the constructor throws, it is
        ' still Nothing there.
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            ' The Id from the data layer is returned unchanged, and item is not checked in
            ' this layer.
            Return metodo.Add(item)
        Finally
            ' This only drops the local reference. With no Catch, any data-layer exception
            ' reaches the caller as is.
            metodo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Actualiza los datos de una cita ya existente en el sistema.
    ''' </summary>
    ''' <param name="item">Objeto de tipo <see cref="Agenda.Entidades.Cita">Agenda.Entidades.Cita</see> con los datos de la cita nueva.</param>
    ''' <remarks>Para indicar que registro será afectado, el Id de la cita debe coincidir con el objeto parámetro.</remarks>
    Public Sub Update(ByVal item As Agenda.Entidades.Cita)
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            ' Only item is passed on, with no separate Id argument.
            metodo.Update(item)
        Finally
            metodo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Elimina una cita de la Agenda.
    ''' </summary>
    ''' <param name="Id">Identificador de la cita elminada.</param>
    Public Sub Delete(ByVal Id As Integer)
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            ' No existence check is made here, so an unknown Id gets whatever the data layer
            ' does with it.
            metodo.Delete(Id)
        Finally
            metodo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Devuelve la cita (única) que se pide.
    ''' </summary>
    ''' <param name="Id">Identifica a la cita buscada.</param>
    ''' <returns>
    ''' Objeto de tipo <see cref="Agenda.Entidades.Citas">Agenda.Entidades.Citas</see> con la cita encontrada.
    ''' </returns>
    Public Function GetOne(ByVal Id As Integer) As Agenda.Entidades.Citas
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            Return metodo.GetOne(Id)
        Finally
            metodo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Devuelve las citas de un contacto.
    ''' </summary>
    ''' <param name="IdContacto">Identifica al contacto buscado.</param>
    ''' <returns>
    ''' Objeto de tipo <see cref="Agenda.Entidades.Citas">Agenda.Entidades.Citas</see> con las citas encontradas.
    ''' </returns>
    Public Function GetAll(ByVal IdContacto As Integer) As Agenda.Entidades.Citas
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            Return metodo.GetAll(IdContacto)
        Finally
            metodo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Devuelve las citas de un contacto dentro de un intervalo de fechas.
    ''' </summary>
    ''' <param name="IdContacto">Identifica al contacto buscado.</param>
    ''' <param name="FechaInicial">Fecha de inicio del intervalo a buscar.</param>
    ''' <param name="FechaFinal">Fecha de fin del intervalo a buscar.</param>
    ''' <returns>
    ''' Objeto de tipo <see cref="Agenda.Entidades.Citas">Agenda.Entidades.Citas</see> con las citas encontradas.
    ''' </returns>
    Public Function GetAll(ByVal IdContacto As Integer, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Agenda.Entidades.Citas
        Dim metodo As Datos.Citas
        Try
            metodo = New Datos.Citas
            ' Both dates are forwarded unchanged and are not compared with each other in this
            ' layer.
            Return metodo.GetAll(IdContacto, FechaInicial, FechaFinal)
        Finally
            metodo = Nothing
        End Try
    End Function

End Class
