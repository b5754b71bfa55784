Imports System.Net.Mail
Imports System.Windows.Controls

Imports Dll_Wpf_UC_Libreria_2020.Util.Net.Mime

Namespace Email
  ''' <summary>
  ''' Clase para componer un mensaje de correo.
  '''  Se le asocia el objeto System.Net.Mail.Attachment con un fichero adjunto
  ''' de la clase LandavelAdjuntoMensaje
  '''   que contendrá el nombre final del fichero.
  ''' </summary>
  Public Class LandavelMensajeCorreo
    Implements IDisposable

#Region "Propiedades"

#Region "Miembros de IDisposable"

    ''' <summary>
    ''' Variable de estado pablica de clase 
    ''' </summary>
    Private campoDisposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return campoDisposedValue
      End Get
    End Property

#End Region 'Miembros de IDisposable


#Region "Variables privadas"

#End Region 'Variables privadas

#Region "Propiedades públicas"

    ''' <summary>
    ''' Each read builds a new MailMessage from CampoMailMessageEntidad, with new MailAddress
    ''' objects and new attachments. The caller owns it and must dispose it, and changes made to the
    ''' result never reach the entity.
    ''' </summary>
    Public ReadOnly Property GetMailMessage As MailMessage
      Get
        Dim aux As New MailMessage
        Try
          'Destinatarios
          For Each addr As MailAddress In CampoMailMessageEntidad.To
            aux.To.Add(New MailAddress(addr.Address, addr.DisplayName))
          Next
          'datos básicos
          aux.From = CampoMailMessageEntidad.From
          If (CampoMailMessageEntidad.CC.Count > 0) Then
            For Each addr As MailAddress In CampoMailMessageEntidad.CC
              aux.CC.Add(New MailAddress(addr.Address, addr.DisplayName))
            Next
          End If
          If (CampoMailMessageEntidad.Bcc.Count > 0) Then
            For Each addr As MailAddress In CampoMailMessageEntidad.Bcc
              aux.Bcc.Add(New MailAddress(addr.Address, addr.DisplayName))
            Next
          End If
          aux.Subject = CampoMailMessageEntidad.Subject
          aux.SubjectEncoding = CampoMailMessageEntidad.SubjectEncoding
          aux.Body = CampoMailMessageEntidad.Body
          aux.BodyEncoding = CampoMailMessageEntidad.BodyEncoding
          aux.Priority = CampoMailMessageEntidad.Priority
          aux.IsBodyHtml = CampoMailMessageEntidad.IsBodyHtml

          'Adjuntos. Hay que generar los objetos correspondientes
          '  a través de las clases de las que disponemos.
          If (CampoMailMessageEntidad.MesajesAdjuntosColeccion.Count > 0) Then
            ' One attachment that cannot be built aborts the whole message.
            For Each unAdjunto As LandavelAdjuntoMensaje In CampoMailMessageEntidad.MesajesAdjuntosColeccion
              aux.Attachments.Add(unAdjunto.GetMailAttachment)
            Next
          End If

          If (CampoMailMessageEntidad.ReplyToList.Count > 0) Then
            For Each unaMail As MailAddress In CampoMailMessageEntidad.ReplyToList
              aux.ReplyToList.Add(New MailAddress(unaMail.Address, unaMail.DisplayName))
            Next
          End If


          Return aux
        Catch ex As Exception
          ' The partly built message is disposed, closing the attachments already added.
          aux.Dispose()
          ' Throw without an argument keeps the original stack trace.
          Throw
        End Try

      End Get
    End Property

#Region "CampoMailMessageEntidad"
    Public Property CampoMailMessageEntidad As LandavelMensajeCorreoEntidad

#End Region 'CampoMailMessageEntidad

#End Region 'Propiedades públicas

#End Region 'Propiedades

#Region "Constroctor"

    Public Sub New(paramMailMessageEntidad As LandavelMensajeCorreoEntidad)
      ' This object keeps, and later disposes, the new entity built here, never the one passed in.
      Me.CampoMailMessageEntidad = New LandavelMensajeCorreoEntidad(paramMailMessageEntidad)
    End Sub

    Public Sub New(paramMensajeCorreo As LandavelMensajeCorreo)
      ' A Nothing argument throws on CampoMailMessageEntidad before anything is stored.
      Me.CampoMailMessageEntidad = New LandavelMensajeCorreoEntidad(paramMensajeCorreo.CampoMailMessageEntidad)
    End Sub


#End Region 'Constroctor

#Region "Métodos"

    ''' <summary>
    ''' A new validation rule runs on every call, with the current culture. IsValid calls this too,
    ''' so each read of IsValid repeats the full check.
    ''' </summary>
    Friend Function Validate() As ValidationResult
      Dim aux As New ValidationResult(True, Nothing)
      Using laValidation As New LandavelMensajeCorreoEntidadValidationRule
        aux = laValidation.Validate(
            Me.CampoMailMessageEntidad,
            System.Globalization.CultureInfo.CurrentCulture)

      End Using
      Return aux
    End Function
    Public ReadOnly Property IsValid As Boolean
      Get
        Return Validate.IsValid
      End Get
    End Property

#Region "Miembros de IDisposable"

    ''' <summary>
    ''' Libera recursos
    ''' </summary>
    ''' <param name="paramQuienMeLLama">Hay que distinguir desde donde se llama, ya que la llamada puede realizarse:
    ''' desde el usuario (paramQuienMeLLama=true) o desde el recolector de basura del sistema 
    ''' (paramQuienMeLLama=false). En las llamadas desde el recolector de basura (finalizador)
    ''' no debemos acceder a ningún objeto de forma segura, ya que el orden de finalización de estos en el GC 
    ''' no esta definido, por eso se comprueba si se ha llamado desde allí para no tocar nada.
    ''' Para saber mas: https://msdn.microsoft.com/es-es/library/ms244737(v=vs.90).aspx </param>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
      ' The flag is set first, so a second call does nothing. Afterwards CampoMailMessageEntidad
      ' is Nothing, so GetMailMessage and Validate fail.
      If Not Me.campoDisposedValue Then
        Me.campoDisposedValue = True
        'Liberación de recursos gestionados.
        If paramQuienMeLLama Then
          If (Me.CampoMailMessageEntidad IsNot Nothing) Then
            Me.CampoMailMessageEntidad.Dispose()
            Me.CampoMailMessageEntidad = Nothing
          End If
        End If

        'Liberación de recursos no gestionados.
      End If
    End Sub

    ''' <summary>
    ''' Este código se agrega para implementar correctamente el modelo descartable.
    ''' Cambiar esta descripción en la sección se usuario y escribir el código de limpieza en el método Dispose(paramQuienMeLlama As Boolean) siguiente.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      ' No cambie este código. Coloque el código de limpieza en el método Dispose(paramQuienMeLlama As Boolean).
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region 'Miembros de IDisposable

#End Region 'Métodos

  End Class
End Namespace
