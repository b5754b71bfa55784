Imports System.ComponentModel
Imports System.Globalization
Imports System.Net.Mail
Imports System.Windows.Controls


Namespace Email
''' <summary>
''' LandavelSmtpHost, contiene la MODEL de la definición del correo a enviar
''' </summary>
Public Class LandavelSmtpHost
    Implements IDisposable

#Region "Constructor(s)"
    ''' <summary>
    ''' Constructor(s)
    ''' </summary>
    Protected Sub New()
        ' do nothing. Prevents other classes from instantiating it (implicitly), with a new()
    End Sub ' New

    ''' <summary>
    ''' Constructor con parámetro
    ''' </summary>
    ''' <param name="paramSmtpHostEntidad"></param>
    Public Sub New(paramSmtpHostEntidad As LandavelSmtpHostEntidad)

        ' do nothing. Prevents other classes from instantiating it (implicitly), with a new()
        Me.New()

        ' --
        Me.campoSmtpHostEntidad = New LandavelSmtpHostEntidad(paramSmtpHostEntidad)

    End Sub ' New

    ''' <summary>
    ''' Constructor con parámetro
    ''' </summary>
    ''' <param name="paramSmtpHost"></param>
    Public Sub New(paramSmtpHost As LandavelSmtpHost)

        ' do the reasing to another class of this type (i want to create a clone)
        Me.New(paramSmtpHost.campoSmtpHostEntidad)

    End Sub ' New

#End Region


    ''' <summary>
    ''' Campo,
    ''' Representa el Servidor SMTP a emplear para el envío del mensaje
    ''' </summary>
    Protected campoSmtpHostEntidad As LandavelSmtpHostEntidad

    ''' <summary>
    ''' Devuelve en campoSmtpHostEntidad la Configuración del servidor Smtp a emplear
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property GetSmtpHostEntidad As LandavelSmtpHostEntidad
        Get
            ' This is the private copy made in the constructor, so edits to the entity passed in
            ' do not reach it. After Dispose it is Nothing.
            Return campoSmtpHostEntidad
        End Get
    End Property

    ''' <summary>
    ''' Crea un SmtpClient con la configuración adecuada, del servidor SMTP (campoSmtpHostEntidad)
    ''' </summary>
    Public ReadOnly Property GetSmtpClient As SmtpClient
        Get
            ' ---
            Dim mySmtpClient As New SmtpClient With {
                    .Credentials = campoSmtpHostEntidad.SmtpCredencialesDeAccesoAlHost,
                    .Host = campoSmtpHostEntidad.SmtpNombreHost,
                    .Port = campoSmtpHostEntidad.SmtpNumeroPuerto,
                    .EnableSsl = campoSmtpHostEntidad.SmtpEnableSsl
            }
            ' --
            Return mySmtpClient
        End Get ' GetSmtpClient
    End Property

    ''' <summary>
    ''' Envía un objeto de tipo MailMessage
    ''' </summary>
    ''' <param name="paramMensajeCorreo"></param>
    ''' <returns></returns>
    Public Function SendMail(paramMensajeCorreo As LandavelMensajeCorreo) As ValidationResult

        ' Safe Default value
        Dim myValidationResult As New ValidationResult(False, String.Format(" Espera - {0}", paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        ' --
        Try
            ' ---
            ' Send the message
            ' It's a Sync call. I'll whait until finished, here. (I could wait until 15" secs)
            Using mySmtpClient As SmtpClient = Me.GetSmtpClient, myMailMessage As MailMessage = paramMensajeCorreo.GetMailMessage
                ' Send blocks the calling thread until the server answers or the client times out. A
                ' new client is built from the entity on every call, so settings changed between sends
                ' take effect on the next one. Any exception thrown inside the Try, including a
                ' failure while building the client, is returned as a failed result with the subject.
                ' Nothing is rethrown.
                mySmtpClient.Send(myMailMessage)
            End Using

            ' --
            myValidationResult = New ValidationResult(True, String.Format(" Enviado - {0}", paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As InvalidOperationException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As SmtpFailedRecipientsException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As SmtpException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As Exception
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        End Try
        ' --
        Return myValidationResult
    End Function ' SendMail

    ''' <summary>
    ''' Función que  Valida el formulario
    ''' </summary>
    ''' <returns></returns>
    Public Function Validate() As ValidationResult

        ' Magic number -1 Safe
        Dim myValidationResult As New ValidationResult(True, Nothing)

        ' ---
        Using mySmtpHostEntidadValidationRule As New LandavelSmtpHostEntidadValidationRule
            ' The copy of the entity is validated, not the object the caller passed in. After
            ' Dispose the field is Nothing, and the rule returns its own failed result for Nothing
            ' instead of throwing.
            myValidationResult = mySmtpHostEntidadValidationRule.Validate(Me.campoSmtpHostEntidad, CultureInfo.CurrentCulture)
        End Using

        ' --
        Return myValidationResult
    End Function ' validate

    ''' <summary>
    ''' Property Devuelve un Booleano que devuelve True Si los datos son consistentes
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Each read runs the full rule again, creating new validators and rebuilding the
            ' message text.
            Return Me.Validate.IsValid
        End Get
    End Property

#Region "Dispose(bool) - Patrón Dispose "
    ''' <summary>
    ''' Campo, Atributo para controlar si la Liberación del Objeto de Disposed para controlar si se ha llamado
    ''' </summary>
    Private campoDisposedValue As Boolean

    ''' <summary>
    ''' Property Implementación del patrón Dispose para controlar si se ha llamado
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            ' Becomes True on the first Dispose call, even when the entity had already been
            ' disposed and was left alone.
            Return campoDisposedValue
        End Get
    End Property

    ''' <summary>
    ''' Función <c>Dispose</c> realiza las tareas definidas para liberar, liberar o restablecer recursos no administrados
    ''' </summary>
    ''' <param name="paramQuienMeLlama"></param>
    Protected Overridable Sub Dispose(paramQuienMeLlama As Boolean)
        ' The flag is set before any cleanup, so a second or re-entrant call does nothing.
        If Not campoDisposedValue Then
            ' --
            campoDisposedValue = True
            ' ---
            If paramQuienMeLlama Then
                ' ---
                If Me.campoSmtpHostEntidad IsNot Nothing Then
                    ' An entity that is already disposed is skipped. In that case the field keeps
                    ' its reference instead of being cleared.
                    If Not Me.campoSmtpHostEntidad.IsDisposed Then
                        Me.campoSmtpHostEntidad.Dispose()
                        ' After this, GetSmtpClient throws on the missing entity. SendMail and
                        ' SendMailAsync report that as an error result because they call it inside
                        ' their Try.
                        Me.campoSmtpHostEntidad = Nothing
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Función Dispose Implmentación de la interfaz 'IDisposable' de la función Dispose
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ---
        Dispose(True)
        ' No finalizer is declared in this class. The call still stops finalization of a derived
        ' type that adds one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' IDisposable Imp

#Region "Sync vs. Async"

    ''' <summary>
    ''' Envía un objeto de tipo MailMessage (Async)
    ''' </summary>
    ''' <param name="paramMensajeCorreo"></param>
    ''' <returns></returns>
    Public Async Function SendMailAsync(paramMensajeCorreo As LandavelMensajeCorreo) As Task(Of ValidationResult)

        ' Safe Default value
        Dim myValidationResult As New ValidationResult(False, String.Format(" Espera - {0}", paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        ' --
        Try
            ' ---
            ' Send the message
            ' Does NOT block in the main thread
            Using mySmtpClient As SmtpClient = Me.GetSmtpClient, myMailMessage As MailMessage = paramMensajeCorreo.GetMailMessage
                ' Await resumes on the captured context, so for a WPF caller the code after it runs
                ' back on the UI thread. The catch blocks mirror SendMail, so both paths give callers
                ' the same result text.
                Await mySmtpClient.SendMailAsync(myMailMessage)
            End Using

            ' --
            myValidationResult = New ValidationResult(True, String.Format(" Enviado - {0}", paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As InvalidOperationException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As SmtpFailedRecipientsException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As SmtpException
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        Catch ex As Exception
            ' --
            myValidationResult = New ValidationResult(False, String.Format(" Error - {0} - {1} ", ex.Message, paramMensajeCorreo.CampoMailMessageEntidad.Subject))

        End Try
        ' --
        Return myValidationResult
    End Function ' SendMail (Async)

#End Region ' Sync v Async
End Class ' LandavelSmtpHost
End Namespace ' Dll_Wpf_Email_2022

' ---  End of File --- 
