' Defines a contact record with name, address, job, company, phone and email fields, plus
' Contactos, a serializable list of such records. The constructor calls Reset, so every string
' field starts as an empty string. ToString turns the surname and first name into a display label.
Imports System.Collections.Generic

<Serializable()> _
Public Class Contactos
    Inherits List(Of Contacto)

End Class

<Serializable()> _
Public Class Contacto
    Private mId As Integer
    Private mNombre As String
    Private mApellido As String
    Private mDomicilio As String
    Private mCargo As String
    Private mEmpresa As String
    Private mTelefono As String
    Private mTelefonoMovil As String
    Private mEmail As String

    ''' <summary>
    ''' Id goes to 0 and all eight string fields to empty strings, which ToString relies on because
    ''' it calls Trim on Apellido and Nombre.
    ''' </summary>
    Public Sub Reset()
        mId = 0
        mApellido = ""
        mNombre = ""
        mDomicilio = ""
        mEmpresa = ""
        mCargo = ""
        mTelefono = ""
        mTelefonoMovil = ""
        mEmail = ""
    End Sub

    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal Value As Integer)
            mId = Value
        End Set
    End Property
    Public Property Nombre() As String
        Get
            Return mNombre
        End Get
        Set(ByVal Value As String)
            mNombre = Value
        End Set
    End Property
    Public Property Apellido() As String
        Get
            Return mApellido
        End Get
        Set(ByVal Value As String)
            mApellido = Value
        End Set
    End Property
    Public Property Domicilio() As String
        Get
            Return mDomicilio
        End Get
        Set(ByVal Value As String)
            mDomicilio = Value
        End Set
    End Property
    Public Property Cargo() As String
        Get
            Return mCargo
        End Get
        Set(ByVal Value As String)
            mCargo = Value
        End Set
    End Property
    Public Property Empresa() As String
        Get
            Return mEmpresa
        End Get
        Set(ByVal Value As String)
            mEmpresa = Value
        End Set
    End Property
    Public Property Telefono() As String
        Get
            Return mTelefono
        End Get
        Set(ByVal Value As String)
            mTelefono = Value
        End Set
    End Property
    Public Property TelefonoMovil() As String
        Get
            Return mTelefonoMovil
        End Get
        Set(ByVal Value As String)
            mTelefonoMovil = Value

        End Set
    End Property

    Public Property Email() As String
        Get
            Return mEmail
        End Get
        Set(ByVal Value As String)
            mEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Without Reset the string fields would start as Nothing, and the Trim calls in ToString would
    ''' then fail.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Trim is used only to test for blank parts; the returned text keeps the original spacing. For
    ''' Apellido "Perez" and Nombre "Ana" the result is "Perez, Ana"; for Apellido "  " and Nombre
    ''' "Ana" it is "Ana".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.Apellido.Trim() <> "" AndAlso Me.Nombre.Trim() <> "" Then
            Return Me.Apellido & ", " & Me.Nombre

        ElseIf Me.Apellido.Trim() <> "" AndAlso Me.Nombre.Trim() = "" Then
            Return Me.Apellido

        ElseIf Me.Apellido.Trim() = "" AndAlso Me.Nombre.Trim() <> "" Then
            Return Me.Nombre
        End If

        ' Reached only when both parts are blank, for example right after construction.
        Return ""
    End Function

End Class
