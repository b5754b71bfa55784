Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Text

Namespace Email
Public Class LandavelMailAddressEntidad
    Implements IDisposable
    Private campoDisposedValue As Boolean
#Region "  Constructor "


    Private campoCuentaCorreo As String = String.Empty

    ''' <summary>
    '''  Guarda en esta propiedad la "cuenta de correo" de la personas que reciben el mensaje
    '''  electrónico
    ''' </summary>
    ''' <value>cuenta con la que envia el correo electrónico</value>
    ''' <returns>cuenta con la que envia el correo electrónico</returns>
    ''' <remarks></remarks>
    Public Property CuentaCorreo As String
        Get
            Return campoCuentaCorreo
        End Get
        Set(value As String)
            ' Host and User are recomputed on every assignment by splitting at the first "@". With
            ' "@" at index 3, User is characters 0 to 2 and Host is everything after index 3,
            ' including any further "@". A blank value, or one without "@", leaves both empty. The
            ' address is not otherwise checked here.
            Dim valHost As String = String.Empty
            Dim valUser As String = String.Empty
            Dim valArroba As Int32 = 0

            If Not String.IsNullOrWhiteSpace(value) Then
                '   Sólo buscamos cuando tiene valores

                valArroba = value.IndexOf("@"c)
                If valArroba > -1 Then
                    valUser = value.Substring(0, valArroba)
                    valHost = value.Substring(valArroba + 1)
                End If

            End If


            '   Guardamos los nuevos valores
            campoCuentaCorreo = value
            campoHost = valHost
            campoUser = valUser

        End Set
    End Property

    Private campoHost As String
    ''' <summary>
    '''   Dominio (por extensión) del que viene. Gmail.com, hotmail.com, etc...
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Host As String
        Get
            Return Me.campoHost
        End Get
    End Property


    Private campoUser As String
    ''' <summary>
    ''' Nombre de la cuenta correo.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property User As String
        Get
            Return Me.campoUser
        End Get
    End Property

    ''' <summary>
    ''' Nombre completo de la persona que envia el correo electrónico.
    '''   Primer nombre y Apellidos
    ''' </summary>
    ''' <value>Primer Nombre y  apellidos de la persona que manda el mensaje electrónico</value>
    ''' <returns>Primer Nombre y  apellidos de la persona que manda el mensaje electrónico</returns>
    ''' <remarks></remarks>
    Public Property NombreMasApellidos As String
    ''' <summary>
    '''  Codificación para que en un correo electrónico no Aparezcan "extraños simbolo" en los nombres
    ''' </summary>
    ''' <value>Tipo de codificación</value>
    ''' <returns>Codificación pra que el nombre de la persona se presente bien</returns>
    ''' <remarks></remarks>
    Public Property DisplayNameEncoding As Encoding

    ''' <summary>
    ''' A blank account throws ArgumentException before any MailAddress is built, and the
    ''' MailAddress constructor may still throw FormatException for a malformed one. With a blank
    ''' name the result has no display name and DisplayNameEncoding is not used. The Catch rethrows
    ''' the exception unchanged.
    ''' </summary>
    Public ReadOnly Property GetMailAddress As MailAddress
        Get
            Dim resultado As MailAddress


            Try
                If String.IsNullOrWhiteSpace(Me.CuentaCorreo) Then
                    Throw New ArgumentException("La cadena {CuentaCorreo} tiene un valor Null, Empty o WhiteSpace")
                End If

                If String.IsNullOrWhiteSpace(Me.NombreMasApellidos) Then
                    '   Sólo la dirección de correo electrónico
                    resultado = New MailAddress(Me.CuentaCorreo)
                Else
                    '   Vó a la jugada completa, Correo-e + Nombre
                    resultado = New MailAddress(Me.CuentaCorreo,
                            Me.NombreMasApellidos, Me.DisplayNameEncoding)
                End If


            Catch ex As Exception

                Throw

            End Try

            Return resultado
        End Get
    End Property

    ''' <summary>
    ''' Protected; every other constructor chains here, so Host and User are always set (empty at
    ''' first) and the encoding defaults to UTF-8.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        Me.CuentaCorreo = String.Empty
        Me.NombreMasApellidos = String.Empty
        Me.DisplayNameEncoding = Encoding.UTF8
    End Sub


    Public Shared Function CreateNew() As LandavelMailAddressEntidad
        Return New LandavelMailAddressEntidad()
    End Function

    ''' <summary>
    ''' Crea un objeto "MailAddress" con los datos necesarios para poder enviar el correo
    ''' electrónico
    ''' </summary>
    ''' <param name="paramCuentaCorreo">cuenta con la que envia el correo electrónico</param>
    ''' <param name="paramNombreCompleto"> Primer Nombre y  apellidos de la persona que manda el mensaje electrónico</param>
    ''' <returns></returns>
    Public Shared Function Create(
        paramCuentaCorreo As String,
        paramNombreCompleto As String) As LandavelMailAddressEntidad

        ' DisplayNameEncoding keeps the UTF-8 default.
        Return New LandavelMailAddressEntidad() With {
            .CuentaCorreo = paramCuentaCorreo,
            .NombreMasApellidos = paramNombreCompleto
        }
    End Function

    Public Sub New(paramCuentaCorreo As String, paramNombreCompleto As String)
        Call Me.New()

        Me.CuentaCorreo = paramCuentaCorreo
        Me.NombreMasApellidos = paramNombreCompleto
    End Sub

    Public Sub New(paramCuentaCorreo As String, paramNombreCompleto As String, paramDisplayNameEncoding As Encoding)
        Call Me.New()

        Me.CuentaCorreo = paramCuentaCorreo
        Me.NombreMasApellidos = paramNombreCompleto
        Me.DisplayNameEncoding = paramDisplayNameEncoding
    End Sub

    Public Sub New(paramCuentaCorreo As String)
        Me.New(paramCuentaCorreo, String.Empty)
    End Sub

    Public Sub New(paramMailAddressEntidad As LandavelMailAddressEntidad)
        Call Me.New()
        Me.CuentaCorreo = paramMailAddressEntidad.CuentaCorreo
        Me.NombreMasApellidos = paramMailAddressEntidad.NombreMasApellidos
        Me.DisplayNameEncoding = paramMailAddressEntidad.DisplayNameEncoding
    End Sub

    ''' <summary>
    ''' DisplayNameEncoding keeps the UTF-8 default; only the address and display name are taken.
    ''' </summary>
    Public Sub New(paramMailAddress As MailAddress)

        Call Me.New()
        Me.CuentaCorreo = paramMailAddress.Address
        Me.NombreMasApellidos = paramMailAddress.DisplayName

    End Sub

    ''' <summary>
    ''' Gives "&lt;account&gt;" when the name is blank; otherwise gives the name in double quotes
    ''' followed by " &lt;account&gt;".
    ''' </summary>
    Public Overrides Function ToString() As String

        If String.IsNullOrWhiteSpace(Me.NombreMasApellidos) Then
            '   Sólo la dirección de correo electrónico
            Return String.Format("<{0}>",
                        Me.CuentaCorreo)
        Else
            '   Vó a la jugada completa, Correo-e + Nombre            
            Return String.Format("{0}{1}{0} <{2}>",
                        """",
                        Me.NombreMasApellidos,
                        Me.CuentaCorreo)
        End If


    End Function

#End Region


#Region "IDisposable Support"

    ' Determina si el método Dispose ha sido invocado.
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        If Not Me.campoDisposedValue Then
            Me.campoDisposedValue = True

            If paramQuienMeLLama Then

            End If


            ' Assigning Nothing runs the CuentaCorreo setter, which also empties Host and User.
            Me.CuentaCorreo = Nothing
            Me.NombreMasApellidos = Nothing

        End If

    End Sub


    ' Visual Basic agrega este código para implementar correctamente el patrón descartable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Ponga el código de limpieza en Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
