Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Util.Net.ValidationRule
    ''' <summary>
    ''' Base de las reglas que validan un texto contra una expresión regular. Un valor Nothing, en
    ''' blanco o que no encaja da un resultado no válido con el texto de error de la regla.
    ''' </summary>
    Public MustInherit Class PatronValidationRule
        Inherits System.Windows.Controls.ValidationRule
        Implements IDisposable

        Private ReadOnly campoPatron As Regex
        Private ReadOnly campoTextoError As String

        Protected Sub New(paramPatron As String, paramTextoError As String)
            MyBase.New()
            campoPatron = New Regex(paramPatron)
            campoTextoError = paramTextoError
        End Sub

        Public Overrides Function Validate(paramValor As Object, paramCultura As CultureInfo) As System.Windows.Controls.ValidationResult
            Dim texto As String = Convert.ToString(paramValor, CultureInfo.InvariantCulture)
            If Not String.IsNullOrWhiteSpace(texto) AndAlso campoPatron.IsMatch(texto.Trim()) Then
                Return System.Windows.Controls.ValidationResult.ValidResult
            End If
            Return New System.Windows.Controls.ValidationResult(False, $"{campoTextoError} Valor recibido [{texto}]")
        End Function

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Dirección de correo: "cuenta@dominio.xxx" o "cuenta@subdominio.dominio.xxx".
    ''' </summary>
    Public Class CorreoElectronicoValidationRule
        Inherits PatronValidationRule

        Public Sub New()
            MyBase.New("^[A-Za-z0-9._%+-]+@([A-Za-z0-9-]+\.)+[A-Za-z]{2,}$",
                       "La dirección de correo electrónico no es válida. Debe ser parecida a [cuenta@dominio.xxx] o [cuenta@subdominio.dominio.xxx].")
        End Sub
    End Class

    ''' <summary>
    ''' Nombre y apellidos de una persona: letras (con acentos), espacios, puntos, apóstrofos y guiones.
    ''' </summary>
    Public Class NombrePersonasValidationRule
        Inherits PatronValidationRule

        Public Sub New()
            MyBase.New("^\p{L}[\p{L} .'-]*$",
                       "El nombre y apellidos no es válido. Solo puede tener letras, espacios, puntos, apóstrofos y guiones.")
        End Sub
    End Class

    ''' <summary>
    ''' Nombre de un servidor: etiquetas de letras, cifras y guiones separadas por puntos, como
    ''' "smtp.telefonica.net" o "localhost".
    ''' </summary>
    Public Class HostSmtpValidationRule
        Inherits PatronValidationRule

        Public Sub New()
            MyBase.New("^[A-Za-z0-9]([A-Za-z0-9-]*[A-Za-z0-9])?(\.[A-Za-z0-9]([A-Za-z0-9-]*[A-Za-z0-9])?)*$",
                       "El nombre del servidor SMTP no es válido. Debe ser parecido a [smtp.telefonica.net].")
        End Sub
    End Class
End Namespace
