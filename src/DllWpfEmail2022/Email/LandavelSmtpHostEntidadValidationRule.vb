Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls
Imports Dll_Wpf_UC_Libreria_2020.Util.Net.ValidationRule

Namespace Email
''' <summary>
''' Validation Rule for LandavelSmtpHostEntidad
''' </summary>
<Serializable>
Public Class LandavelSmtpHostEntidadValidationRule
    Inherits ValidationRule
    Implements IDisposable

#Region "Constructor(s)"

    ''' <summary>
    ''' Constructor by default
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region ' Contructor(s)

#Region "Validate"

    ''' <summary>
    ''' Validacion (comprobacion) de datos del registro LandavelSmtpHostEntidad
    ''' </summary>
    ''' <param name="paramValue"></param>
    ''' <param name="paramCultureInfo"></param>
    ''' <returns></returns>
    Public Overrides Function Validate(paramValue As Object, paramCultureInfo As CultureInfo) As ValidationResult

        ' Valid Always
        If paramCultureInfo Is Nothing Then
            ' A Nothing culture falls back to the current one, so the StringWriter below always
            ' gets a format provider.
            paramCultureInfo = CultureInfo.CurrentCulture
        End If

        ' --
        If paramValue Is Nothing Then

            ' ---
            Using sw As New StringWriter(paramCultureInfo)
                sw.WriteLine("En teoría... el objeto [paramValue] debe contener un objeto [ LandavelSmtpHostEntidad]")
                sw.WriteLine("y en realidad contiene un valor [Nothing] ")
                sw.Flush()
                ' ---
                Return New ValidationResult(False, sw.ToString)
            End Using

        Else

            ' --
            Dim myLandavelSmtpHostEntidad As LandavelSmtpHostEntidad

            ' A value of the wrong type makes DirectCast throw, and that is turned into a failed
            ' result. For that input this overload returns a result instead of throwing.
            Try
                ' ---
                myLandavelSmtpHostEntidad = DirectCast(paramValue, LandavelSmtpHostEntidad)

            Catch ex As Exception
                ' Error inesperado. en el CAST
                ' Step 3, cuando se muestra es el ultimo
                Using sw As New StringWriter(paramCultureInfo)
                    sw.WriteLine("Problemas de conversión")
                    sw.WriteLine("En teoría... el objeto [paramValue] debe contener (en realidad) un objeto [LandavelSmtpHostEntidad]")
                    sw.WriteLine("Problema: {0}", ex.Message)
                    sw.Flush()
                    ' --
                    Return New ValidationResult(False, sw.ToString)
                End Using
                ' --- End Using StringWriter
            End Try

            ' --- Comprobar contenido
            Dim resultadoValidacion As ValidationResult = Validate(myLandavelSmtpHostEntidad.CuentaCorreo, myLandavelSmtpHostEntidad.NombreMasApellidos, myLandavelSmtpHostEntidad.SmtpContraseñaDeAccesoAlHost, myLandavelSmtpHostEntidad.SmtpNombreHost, myLandavelSmtpHostEntidad.SmtpNumeroPuerto)

            ' --
            Return resultadoValidacion
        End If ' paramValue Is Nothing Then

    End Function ' Validate

    ''' <summary>
    ''' Validacion de los datos para el servidor Smtp 
    ''' </summary>
    ''' <param name="paramRemitenteCuentaCorreo">
    ''' </param>
    ''' <param name="paramRemitenteNombreCompleto">
    ''' </param>
    ''' <param name="paramRemitenteContraseña"></param>
    ''' <param name="paramSmtpNombreHost">
    ''' </param>
    ''' <param name="paramSmtpNumeroPuerto">
    ''' </param>
    ''' <returns></returns>
    Public Overloads Function Validate(paramRemitenteCuentaCorreo As String, paramRemitenteNombreCompleto As String, paramRemitenteContraseña As String, paramSmtpNombreHost As String, paramSmtpNumeroPuerto As Integer) As ValidationResult

        ' --
        Dim listaProblemas As New List(Of String)

        ' Al Castellano
        Dim myValidationResult As ValidationResult = ValidationResult.ValidResult

        ' --
        If String.IsNullOrWhiteSpace(paramRemitenteCuentaCorreo) Then
            ' Each check adds to the list instead of returning, so one call reports every problem
            ' at once.
            listaProblemas.Add("La cuenta de correo del remitente, es decir, el nombre de usuario de inicio de sesión en el servidor SMTP tiene un valor [Nothing]. Por ejemplo, debería tener un valor parecido a este [NOMBREUSUARIO@gmail.com] ")
        Else
            ' Checking with regions (Consult)
            Using validaCorreoElectronico As New CorreoElectronicoValidationRule
                ' The nested rules are called with a Nothing culture. If the list ends up empty,
                ' the last nested result is returned, and it is valid, because any invalid one
                ' would have added a problem.
                myValidationResult = validaCorreoElectronico.Validate(paramRemitenteCuentaCorreo, Nothing)
                If Not myValidationResult.IsValid Then
                    listaProblemas.Add(Convert.ToString(myValidationResult.ErrorContent))
                End If
            End Using ' Despose

        End If ' If String.IsNullOrWhiteSpace(paramRemitenteCuentaCorreo) Then

        ' The password is only checked for being present, not for its format.
        If String.IsNullOrWhiteSpace(paramRemitenteContraseña) Then
            listaProblemas.Add("La contraseña para el inicio de sesión en el servidor SMTP tiene un valor [Nothing].")
        End If

        If String.IsNullOrWhiteSpace(paramRemitenteNombreCompleto) Then
            listaProblemas.Add("FALTA el nombre y apellidos del remitente del mensaje, de usuario de inicio de sesión en el servidor SMTP")
        Else
            ' Checking with regions (Consult)
            Using validaNombrePersonas As New NombrePersonasValidationRule
                myValidationResult = validaNombrePersonas.Validate(paramRemitenteNombreCompleto, Nothing)
                If Not myValidationResult.IsValid Then
                    listaProblemas.Add(Convert.ToString(myValidationResult.ErrorContent))
                End If
            End Using ' Despose

        End If ' If String.IsNullOrWhiteSpace(paramRemitenteNombreCompleto) Then

        If String.IsNullOrWhiteSpace(paramSmtpNombreHost) Then
            listaProblemas.Add("FALTA, Nombre del servidor SMTP. Por ejemplo, debería tener un valor parecido a este [smtp.telefonica.net] ")
        Else
            ' Checking with regions (Consult)
            Using validaNombreHostSmtp As New HostSmtpValidationRule
                myValidationResult = validaNombreHostSmtp.Validate(paramSmtpNombreHost, Nothing)
                If Not myValidationResult.IsValid Then
                    listaProblemas.Add(Convert.ToString(myValidationResult.ErrorContent))
                End If
            End Using ' Despose

        End If ' If String.IsNullOrWhiteSpace(paramSmtpNombreHost) Then

        ' SmtpClient rejects a port of zero or less when GetSmtpClient assigns it, and this check
        ' catches that case before any send. No upper limit is checked here.
        If paramSmtpNumeroPuerto <= 0 Then
            listaProblemas.Add("Puerto del servidor SMTP Valor incorrecto. El valor por defecto es el puerto 25")
        End If

        ' --
        If listaProblemas.Count > 0 Then
            ' Magic Number -1 Safe
            Dim myNumero As Integer
            ' ---
            Using sw As New StringWriter(CultureInfo.CurrentCulture)
                ' Two problems produce "PROBLEMAS: (hay 2)" followed by "[1] - ..." and "[2] -
                ' ...". Numbering starts at 1 because myNumero starts at 0 and is incremented
                ' before each line is written.
                If listaProblemas.Count = 1 Then
                    sw.WriteLine("PROBLEMA: (solo 1)")
                Else
                    sw.WriteLine("PROBLEMAS: (hay {0})", listaProblemas.Count)
                End If
                For Each myTextBuffer As String In listaProblemas
                    ' --
                    ' Increments
                    myNumero += 1
                    ' ---
                    sw.WriteLine("[{0}] - {1}", myNumero, myTextBuffer)
                Next
                sw.Flush()
                ' ---
                Return New ValidationResult(False, sw.ToString)
            End Using
        Else
            ' Está OK.
            ' ---
            Return myValidationResult
        End If ' listaProblemas.Count > 0 Then

    End Function ' Validate

#End Region ' Validate

#Region " Dispose (bool) - Patrón Dispose - Liberar, liberar o restablecer recursos no administrados "

    ''' <summary>
    ''' Atributo para controlar si la ya he llamado a la Liberacion del Objeto de Dispose
    ''' </summary>
    Private _disposedValue As Boolean

    ''' <summary>
    ''' Función que indica si la llamada a la función Liberacion del Objeto de Dispose
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Función Dispose realiza las tareas definidas para liberar, liberar o restablecer recursos no administrados
    ''' </summary>
    ''' <param name="paramQuienMeLLama"></param>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        ' This rule holds nothing to release. The flag only backs IsDisposed.
        If Not _disposedValue Then
            ' ---
            _disposedValue = True
            ' ---
            If paramQuienMeLLama Then

            End If

        End If

    End Sub
#End Region ' Dispose

#Region "Dispose"

    ''' <summary>
    ''' Implmentación de la interfaz 'IDisposable' de la función Dispose
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ---
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region ' Dispose

End Class ' LandavelSmtpHostEntidadValidationRule
End Namespace ' Dll_Wpf_Email_2022
' ---  End of File --- 
