' Defines an appointment record holding a contact id, topic, date, state and meeting result, plus
' Citas, a serializable list of such records. The constructor runs Reset, so every new Cita starts
' with empty strings, state NoComenzada and today's date rather than Nothing values.
Imports System.Collections.Generic

<Serializable()> _
Public Class Citas
    Inherits List(Of Cita)

End Class
<Serializable()> _
Public Class Cita
    Private mId As Integer
    Private mIdContacto As Integer
    Private mTema As String
    Private mFecha As Date
    Private mEstado As EstadoCita
    Private mResultadoReunion As String

    ''' <summary>
    ''' Restores the defaults; Fecha gets DateTime.Today, so its time part is midnight rather than
    ''' the current time.
    ''' </summary>
    Public Sub Reset()
        mId = 0
        mIdContacto = 0
        mTema = ""
        mEstado = EstadoCita.NoComenzada
        mResultadoReunion = ""
        mFecha = System.DateTime.Today()
    End Sub
#Region " Propiedades "

    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal Value As Integer)
            mId = Value
        End Set
    End Property

    Public Property IdContacto() As Integer
        Get
            Return mIdContacto
        End Get
        Set(ByVal Value As Integer)
            mIdContacto = Value
        End Set
    End Property

    Public Property Tema() As String
        Get
            Return mTema
        End Get
        Set(ByVal Value As String)
            mTema = Value
        End Set
    End Property

    Public Property Fecha() As Date
        Get
            Return mFecha
        End Get
        Set(ByVal Value As Date)
            mFecha = Value
        End Set
    End Property

    Public Property Estado() As EstadoCita
        Get
            Return mEstado
        End Get
        Set(ByVal Value As EstadoCita)
            mEstado = Value
        End Set
    End Property

    Public Property ResultadoReunion() As String
        Get
            Return mResultadoReunion
        End Get
        Set(ByVal Value As String)
            mResultadoReunion = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' NoComenzada is the first member and so has value 0, which is also the value an unassigned
    ''' EstadoCita field holds.
    ''' </summary>
    Public Enum EstadoCita
        NoComenzada
        Asistida
        Cancelada
    End Enum

    ''' <summary>
    ''' Calling Reset here keeps Tema and ResultadoReunion non-Nothing from the start.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

End Class
