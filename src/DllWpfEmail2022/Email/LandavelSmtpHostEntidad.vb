Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Controls
Imports Dll_Wpf_UC_Libreria_2020.Util.Ini

Namespace Email
''' <summary>
''' Class LandavelSmtpHostEntidad
''' </summary>
Public Class LandavelSmtpHostEntidad
    Inherits LandavelMailAddressEntidad

#Region "Constantes para la Serialización"
    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const CUENTA_CORREO As String = "CuentaCorreo"

    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const NOMBRE_COMPLETO As String = "NombreCompleto"

    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const SMTP_CONTRASEÑA As String = "SmtpContrasenya"

    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const SMTP_HOST As String = "SmtpNombreHost"

    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const SMTP_PUERTO As String = "SmtpNumeroPuerto"

    ''' <summary>
    ''' CONSTANTE para el la clave. Debe aparecer
    ''' ¡¡ ESTE NOMBRE (PropertyName) NO SE PUEDE CAMBIAR !!
    ''' (Aunque se puede sobrecargar si se quiere. Y esta en los dos sitios)
    ''' </summary>
    Private Const SMTP_ENABLE As String = "SmtpEnableSsl"
#End Region ' Constantes

#Region "Smtp Host - Email - Password Security"
    ''' <summary>
    ''' Contraseña en el Servidor SMTP (sin encriptar)
    ''' </summary>
    ''' <returns></returns>
    Public Property SmtpContraseñaDeAccesoAlHost As String

    ''' <summary>
    ''' Smtp SmtpCredencialesDeAccesoAlHost (Email as User con password)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property SmtpCredencialesDeAccesoAlHost As NetworkCredential
        Get
            ' A new credential is built on each read, with the account address as the user name
            ' and the stored password as is. Changing either property affects only clients built
            ' afterwards.
            Return New NetworkCredential(Me.CuentaCorreo, Me.SmtpContraseñaDeAccesoAlHost)
        End Get
    End Property
#End Region

#Region "Smtp Host"
    ''' <summary>
    ''' campoSmtpHostEntidad.Código del Servidor SMTP de ...
    ''' </summary>
    Public Property SmtpNombreHost As String

    ''' <summary>
    ''' campoSmtpHostEntidad.Puerto del servidor SMTP.
    ''' </summary>
    Public Property SmtpNumeroPuerto As Integer

    ''' <summary>
    ''' campoSmtpHostEntidad.Habilita el Ssl en el servidor SMTP
    ''' </summary>
    Public Property SmtpEnableSsl As Boolean
#End Region

#Region "Constructor(s)"
    ''' <summary>
    ''' Finaliza en dispose
    ''' </summary>
    Protected Sub New()

        ' Protected so that instances come from CreateNew, Create or the public constructors. The
        ' defaults below are port 587 with SSL on, and an empty host and password, which keep
        ' IsEmpty true until those are filled in.
        MyBase.New()  ' Empty

        ' Inicializo las variables [OPTION STRICT ON]
        ' --- Default Util Data for Testing (Fake) ---
        Me.SmtpContraseñaDeAccesoAlHost = String.Empty
        Me.SmtpNombreHost = String.Empty
        Me.SmtpNumeroPuerto = 587
        Me.SmtpEnableSsl = True
        ' ---
    End Sub ' New

    ''' <summary>
    ''' Factory - Create a new instance for this class
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateNew() As LandavelSmtpHostEntidad
        ' --
        Return New LandavelSmtpHostEntidad
    End Function

    ''' <summary>
    ''' Factory - Create a new instance for this class, with parameter
    ''' </summary>
    ''' <param name="paramRemitenteCuentaCorreo"></param>
    ''' <param name="paramRemitenteNombreCompleto"></param>
    ''' <param name="paramRemitenteContraseña"></param>
    ''' <param name="paramSmtpNombreHost"></param>
    ''' <param name="paramSmtpNumeroPuerto"></param>
    ''' <param name="paramSmtpEnableSsl"></param>
    ''' <returns></returns>
    Public Shared Function Create(paramRemitenteCuentaCorreo As String, paramRemitenteNombreCompleto As String, paramRemitenteContraseña As String, paramSmtpNombreHost As String, paramSmtpNumeroPuerto As Integer, paramSmtpEnableSsl As Boolean) As LandavelSmtpHostEntidad

        ' --
        Return New LandavelSmtpHostEntidad() With {
            .CuentaCorreo = paramRemitenteCuentaCorreo,
            .NombreMasApellidos = paramRemitenteNombreCompleto,
            .SmtpContraseñaDeAccesoAlHost = paramRemitenteContraseña,
            .SmtpNombreHost = paramSmtpNombreHost,
            .SmtpNumeroPuerto = paramSmtpNumeroPuerto,
            .SmtpEnableSsl = paramSmtpEnableSsl
        }
    End Function


    ''' <summary>
    ''' Constructor con parámetros. Crea un nuevo contenido para el Servidor SMTP
    ''' </summary>
    Public Sub New(paramRemitenteCuentaCorreo As String, paramRemitenteNombreCompleto As String, paramRemitenteContraseña As String, paramSmtpNombreHost As String, paramSmtpNumeroPuerto As Integer, paramSmtpEnableSsl As Boolean)
        ' Each default set below is replaced right after by its argument, so the arguments always
        ' win, even when they are empty or zero.
        MyBase.New(paramRemitenteCuentaCorreo, paramRemitenteNombreCompleto)

        ' Inicializo las variables [OPTION STRICT ON]
        ' --- Default Util Data for Testing (Fake) ---
        Me.SmtpContraseñaDeAccesoAlHost = String.Empty
        Me.SmtpNombreHost = String.Empty
        Me.SmtpNumeroPuerto = 587
        Me.SmtpEnableSsl = True
        ' ---
        Me.SmtpContraseñaDeAccesoAlHost = paramRemitenteContraseña
        Me.SmtpNombreHost = paramSmtpNombreHost
        Me.SmtpNumeroPuerto = paramSmtpNumeroPuerto
        Me.SmtpEnableSsl = paramSmtpEnableSsl

    End Sub

    ''' <summary>
    ''' Constructor <c>New</c> instancia un nuevo contenido para el Servidor SMTP
    ''' </summary>
    Public Sub New(paramSmtpHostEntidad As LandavelSmtpHostEntidad)
        ' This copies another entity. The source is read first, so a Nothing source throws before
        ' any field is set. Afterwards the copy and the source are separate objects that are
        ' disposed independently.
        MyBase.New(paramSmtpHostEntidad.CuentaCorreo, paramSmtpHostEntidad.NombreMasApellidos)

        ' Inicializo las variables [OPTION STRICT ON]
        ' --- Default Util Data for Testing (Fake) ---
        Me.SmtpContraseñaDeAccesoAlHost = String.Empty
        Me.SmtpNombreHost = String.Empty
        Me.SmtpNumeroPuerto = 587
        Me.SmtpEnableSsl = True
        ' ---
        Me.SmtpContraseñaDeAccesoAlHost = paramSmtpHostEntidad.SmtpContraseñaDeAccesoAlHost
        Me.SmtpNombreHost = paramSmtpHostEntidad.SmtpNombreHost
        Me.SmtpNumeroPuerto = paramSmtpHostEntidad.SmtpNumeroPuerto
        Me.SmtpEnableSsl = paramSmtpHostEntidad.SmtpEnableSsl

    End Sub

#Region "Leer Escribir datos en el .ini"
    ''' <summary>
    ''' Graba el contenido de un objeto  de tipo 'LandavelSmtpHostEntidad' en el .ini
    ''' </summary>
    Public Sub SaveMemento()

        ' --
        Try
            ' ---
            Dim myObtenerNombreSinExtension As String = Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod.Module.Name)
            ' GetCurrentMethod reports the declaring type, so the INI section is always
            ' "LandavelSmtpHostEntidad", even for derived types such as
            ' LandavelSmtpHostEntidadQuadedex. The file name is the module name without its
            ' extension; for example, a module "Lib.dll" gives "Lib".
            Dim myParaqueSeaEstaticoElNombre As String = MethodBase.GetCurrentMethod.DeclaringType.Name
            ' --
            Using contenedorIniFile As New IniFile(myObtenerNombreSinExtension)
                ' ---
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, CUENTA_CORREO, Me.CuentaCorreo)
                ' These keys must stay the same as the ones LoadMemento reads. Renaming a constant
                ' leaves values that were saved earlier unreadable under the new key.
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, NOMBRE_COMPLETO, Me.NombreMasApellidos)
                ' The password is written exactly as it is held in the property.
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, SMTP_CONTRASEÑA, Me.SmtpContraseñaDeAccesoAlHost)
                ' ---
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, SMTP_HOST, Me.SmtpNombreHost)
                ' LoadMemento reads these two values back with GetInt32 and GetBoolean, so what is
                ' written here has to parse as those types.
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, SMTP_PUERTO, Me.SmtpNumeroPuerto)
                contenedorIniFile.WriteValue(myParaqueSeaEstaticoElNombre, SMTP_ENABLE, Me.SmtpEnableSsl)
                ' --
                contenedorIniFile.Flush()
            End Using

        Catch ex As Exception

            ' Error inesperado, se gestiona y se lanza, aqui mismo
            ' Step 3, cuando se muestra es el ultimo
            Using sw As StringWriter = New StringWriter

                ' Default
                sw.WriteLine("---")
                ' The wrapper keeps the original exception as InnerException. Its message is a
                ' header line, the inner message and an end marker.
                sw.WriteLine("Ocurrió durante el proceso de escritura de datos de 'INI' ")
                sw.WriteLine(ex.Message)

                ' --
                sw.WriteLine(" /Eof")
                sw.Flush()

                ' Lanza la excepción, dentro del catch. Es sincrona
                Throw New Exception(sw.ToString, ex)
            End Using ' using StringWritter
        End Try

    End Sub ' SaveMemento

    ''' <summary>
    ''' Carga el contenido de un objeto de tipo 'LandavelSmtpHostEntidad' desde el .ini
    ''' </summary>
    Public Sub LoadMemento()
        ' --
        Try
            ' ---
            Dim myObtenerNombreSinExtension As String = Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod.Module.Name)
            ' This uses the same file and section rule as SaveMemento, so a save followed by a
            ' load round-trips within one module and type.
            Dim myParaqueSeaEstaticoElNombre As String = MethodBase.GetCurrentMethod.DeclaringType.Name
            ' --
            Using contenedorIniFile As New IniFile(myObtenerNombreSinExtension)
                ' ---
                Me.CuentaCorreo = contenedorIniFile.GetString(myParaqueSeaEstaticoElNombre, CUENTA_CORREO, String.Empty)
                ' A missing key gives an empty string for the account, the name and the password,
                ' replacing any earlier values. The host falls back to its current value instead.
                Me.NombreMasApellidos = contenedorIniFile.GetString(myParaqueSeaEstaticoElNombre, NOMBRE_COMPLETO, String.Empty)
                Me.SmtpContraseñaDeAccesoAlHost = contenedorIniFile.GetString(myParaqueSeaEstaticoElNombre, SMTP_CONTRASEÑA, String.Empty)
                ' ---
                Me.SmtpNombreHost = contenedorIniFile.GetString(myParaqueSeaEstaticoElNombre, SMTP_HOST, Me.SmtpNombreHost)
                ' ---
                Me.SmtpNumeroPuerto = contenedorIniFile.GetInt32(myParaqueSeaEstaticoElNombre, SMTP_PUERTO, 587)
                ' A missing port gives 587 and a missing SSL flag gives True, which match the
                ' constructor defaults.
                Me.SmtpEnableSsl = contenedorIniFile.GetBoolean(myParaqueSeaEstaticoElNombre, SMTP_ENABLE, True)
            End Using

        Catch ex As Exception

            ' Error inesperado, se gestiona y se lanza, aqui mismo
            ' Step 3, cuando se muestra es el ultimo
            Using sw As StringWriter = New StringWriter

                ' Default
                sw.WriteLine("---")
                sw.WriteLine("Ocurrió durante el proceso de Lectura de datos de 'INI' ")
                sw.WriteLine(ex.Message)

                ' --
                sw.WriteLine(" /Eof")
                sw.Flush()

                ' Lanza la excepción, dentro del catch. Es sincrona
                Throw New Exception(sw.ToString, ex)
            End Using ' using StringWritter
        End Try
    End Sub ' LoadMemento
#End Region ' Leer Escribir

#End Region

    ''' <summary>
    ''' Formulario del Servidor SMTP, para cambiar datos
    ''' </summary>
    ''' <returns></returns>
    Public Function ShowDialog() As Boolean?
        ' ---
        Dim myFormSmtp As New WindowSMTP()
        ' The dialog is given a copy from ToVO, so cancelling leaves this object unchanged.
        myFormSmtp.FromVO(Me.ToVO)
        ' ---
        Dim myResultadoDialog As Boolean? = myFormSmtp.ShowDialog

        ' --- Como Resharper cuando hay negación --
        If myResultadoDialog = True Then
            ' Only an explicit True copies the edits back. With a result of False or Nothing the
            ' comparison is not True, and the edits are discarded.
            Me.FromVO(myFormSmtp.ToVO)
        End If
        ' --- End Como Resharper ---

        myFormSmtp.Hide()
        ' The window is closed after ShowDialog has returned, so it cannot be shown again. The
        ' next call creates a new one.
        myFormSmtp.Close()

        Return myResultadoDialog

    End Function ' ShowDialog

#Region "GET - SET ValueObject VO / Dto"
    ''' <summary>
    ''' Devuelve un VO/dto de 'LandavelSmtpHostEntidad'
    ''' </summary>
    Public Function ToVO() As LandavelSmtpHostEntidad

        ' --
        Dim myData As LandavelSmtpHostEntidad = CreateNew()

        ' --
        With myData

            ' Util Data from the Object Source
            ' === Util Data ===
            ' Cuenta de correo de la entidad, información
            .CuentaCorreo = Me.CuentaCorreo

            ' Any property added to this class has to be added here and in FromVO, or the dialog
            ' round trip drops it.
            .SmtpContraseñaDeAccesoAlHost = Me.SmtpContraseñaDeAccesoAlHost

            ' Both are destination properties NOT source, from the ValueObject
            ' These values are (OUT)
            ' =====
            ' Util.Data
            .NombreMasApellidos = Me.NombreMasApellidos
            ' ---
            .SmtpNombreHost = Me.SmtpNombreHost
            .SmtpNumeroPuerto = Me.SmtpNumeroPuerto
            .SmtpEnableSsl = Me.SmtpEnableSsl
            ' ---
        End With
        ' --
        Return myData

    End Function ' toVO

    ''' <summary>
    ''' Carga el contenido de un objeto de tipo 'LandavelSmtpHostEntidad'
    ''' </summary>
    Public Sub FromVO(paramSmtpHostEntidad As LandavelSmtpHostEntidad)
        ' === Util Data ===	
        Me.CuentaCorreo = paramSmtpHostEntidad.CuentaCorreo

        ' The values are copied, not the object itself. A Nothing argument throws on this first
        ' read, before any field has changed.
        Me.SmtpContraseñaDeAccesoAlHost = paramSmtpHostEntidad.SmtpContraseñaDeAccesoAlHost

        ' Both are destination properties, from the ValueObject
        ' These values are (IN)
        ' =====
        ' Util.Data
        Me.NombreMasApellidos = paramSmtpHostEntidad.NombreMasApellidos
        Me.SmtpNombreHost = paramSmtpHostEntidad.SmtpNombreHost
        Me.SmtpNumeroPuerto = paramSmtpHostEntidad.SmtpNumeroPuerto
        Me.SmtpEnableSsl = paramSmtpHostEntidad.SmtpEnableSsl

    End Sub ' fromVO
#End Region

    ''' <summary>
    ''' Si algún campo obligatorio, NO tiene un valor, ...
    ''' </summary>
    ''' <returns></returns>
    Public Function IsEmpty() As Boolean

        ' Magic boolean -1 Safe 
        Dim myIsEmpty As Boolean = False

        ' Comprobar sin un valor lógico, no esta vacío
        Dim myEstaVacio As Boolean = Not (Not String.IsNullOrWhiteSpace(Me.CuentaCorreo) AndAlso Not String.IsNullOrWhiteSpace(Me.SmtpContraseñaDeAccesoAlHost) AndAlso Not String.IsNullOrWhiteSpace(Me.NombreMasApellidos) AndAlso Not String.IsNullOrWhiteSpace(Me.SmtpNombreHost))

        ' Comprobar los numéricos. 
        myEstaVacio = myEstaVacio OrElse (Me.SmtpNumeroPuerto <= 0)

        ' --
        If myEstaVacio Then

            ' The result is True when the account, password, name or host is Nothing, empty or
            ' whitespace, or when the port is zero or less. For example, a host of "  " or a port
            ' of 0 counts as empty. SmtpEnableSsl is not checked.
            myIsEmpty = True

        End If ' if

        Return myIsEmpty
    End Function ' IsEmpty

#Region "Validaciones con ValidationRule"
    ''' <summary>
    ''' Función <c>Validate</c> funcion que valida todos los datos del formulario
    ''' </summary>
    Friend Function Validate() As ValidationResult

        ' Magic number -1 Safe
        Dim myValidationResult As New ValidationResult(True, Nothing)

        ' ---
        Using mySmtpHostEntidadValidationRule As New LandavelSmtpHostEntidadValidationRule()
            ' Unlike IsEmpty, the rule also checks the format of the address, the name and the
            ' host. It still ignores SmtpEnableSsl.
            myValidationResult = mySmtpHostEntidadValidationRule.Validate(Me, CultureInfo.CurrentCulture)
        End Using

        ' --
        Return myValidationResult
    End Function ' validate

    ''' <summary>
    ''' Boolean Bandera que devuelve el estado True Si los datos son consistentes
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' The value is recomputed on every read.
            Return Me.Validate.IsValid
        End Get
    End Property
#End Region


#Region " Dispose (bool) - Sobrecarga Patrón Dispose - Reset campos a su estado inicial "
    ''' <summary>
    ''' Actualiza la Liberación de los campos de LandavelSmtpHostEntidad a su estado inicial 
    ''' </summary>
    ''' <param name="paramQuienMeLLama"></param>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)

        ' ---
        If Not Me.IsDisposed Then

            ' ---
            If paramQuienMeLLama Then
                ' ---
            End If
            ' Reset de los campos y llamada a la función base del patrón Dispose
            Me.SmtpContraseñaDeAccesoAlHost = Nothing
            ' Assigning Nothing to an Integer or a Boolean gives 0 and False. After Dispose,
            ' IsEmpty is therefore True and validation fails on the port.
            Me.SmtpNombreHost = Nothing
            Me.SmtpNumeroPuerto = Nothing
            Me.SmtpEnableSsl = Nothing
            ' The base is always called with True, whatever argument came in. This override keeps
            ' no flag of its own, so repeat calls are stopped only by IsDisposed.
            MyBase.Dispose(True)

        End If
        ' --- End If Not Me.IsDisposed Then
    End Sub
#End Region ' Disposed

End Class ' LandavelSmtpHostEntidad



''' <summary>
''' Clase DATO
''' </summary>
Public Class LandavelSmtpHostEntidadQuadedex
    Inherits LandavelSmtpHostEntidad

#Region "Constructor(s)"

    ''' <summary>
    ''' Factory - Create a new instance for this class  and sets defaults
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateNew() As LandavelSmtpHostEntidadQuadedex
        ' --
        Return New LandavelSmtpHostEntidadQuadedex
    End Function ' CreateNew

    ''' <summary>
    ''' Constructor. Que también inicializa las variables a los valores por defecto necesarios, para la entidad
    ''' </summary>
    Public Sub New()
        ' ---
        Me.CuentaCorreo = "usuario.prueba@correo.example"
        ' The base parameterless constructor runs first, and these values then replace its
        ' defaults. Port 587 with EnableSsl is the submission port on which SmtpClient switches to
        ' TLS with STARTTLS. LoadMemento on this type reads and writes the base type's section.
        Me.NombreMasApellidos = "Usuario De Prueba"
        Me.SmtpContraseñaDeAccesoAlHost = "<SMTP_PASSWORD>"
        Me.SmtpNombreHost = "smtp.gmail.com"
        Me.SmtpNumeroPuerto = 587
        Me.SmtpEnableSsl = True
        ' ---
    End Sub

#End Region

End Class ' LandavelSmtpHostEntidadQuadedex
End Namespace ' Dll_Wpf_Email_2022
' ---  End of File --- 
