Imports System.Threading
Imports System.Windows.Controls
Imports Dll_Wpf_UC_Libreria_2020.Util
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_UC_Libreria_2020.Util.Task
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces

Namespace Email
  ''' <summary>
  ''' Sends one LandavelMensajeCorreo through one LandavelSmtpHost as a command. CanExecute gates
  ''' it, ExecuteTrabajo starts it, and the outcome is left in TaskStatus, IsBusy and
  ''' ResultadoValidacion.
  ''' </summary>
  Public Class EnviarMensajeTask
    Inherits VariablesTaskBase
    Implements ICommandSencilla


#Region "Propiedades"

#Region "Campos"

    Public Property ElSevidorHostSmtp As LandavelSmtpHost
    Public Property UnMensajeDeCorreo As LandavelMensajeCorreo

#End Region 'Campos

#End Region

#Region "Constructores"

    Protected Sub New()
      MyBase.New()
    End Sub

    Public Shared Function CreateNew() As EnviarMensajeTask
      Return New EnviarMensajeTask
    End Function

    ''' <summary>
    ''' Without these arguments, Progress is Nothing and the token is the default CancellationToken,
    ''' so no progress is reported and the run is never cancelled.
    ''' </summary>
    Public Sub New(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo)
      Me.new(paramHostSmtp, paramUnMensajeDeCorreo, Nothing, Nothing)
    End Sub

    Public Sub New(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo,
                   paramProgress As IProgress(Of PorcentajeRealizadoEventArgs), paramTokenCancelacion As CancellationToken)
      Me.new()
      ElSevidorHostSmtp = paramHostSmtp
      UnMensajeDeCorreo = paramUnMensajeDeCorreo
      Me.Progress = paramProgress
      Me.TokenCancelacion = paramTokenCancelacion
    End Sub


#End Region 'Constructores


#Region "Métodos"

    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged
    Private campoCanExecuteAnterior As Boolean = True

    ''' <summary>
    ''' Método para determinar si se puede lanzar el comando que me han pasado.
    ''' Esta comprobación es muy útil y confortable para que solo se active
    ''' el botón Run si en el origen de datos y en el recipiente final de los datos.
    '''  tenemos un host SMTP correcto y un mensaje Mail correcto.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
      ' The host is checked before the message, and the message check runs only while bRet is
      ' still True, so ResultadoValidacion holds the first failure found.
      Dim bRet As Boolean = True

      If bRet Then
        If (ElSevidorHostSmtp Is Nothing) Then
          Dim strMensaje As String = ComponerMensajeParaErrorContent(
            False,
            Nothing,
            "SendMailAsync Mensaje",
            "ArgumentNullExcption",
            "CanExecute - Objeto {ElSevidorHostSmtp} Is Nothing | ")

          ResultadoValidacion = New ValidationResult(False, strMensaje)
          bRet = False
        Else
          If (Not ElSevidorHostSmtp.IsValid) Then
            ResultadoValidacion = New ValidationResult(False, ElSevidorHostSmtp.Validate.ErrorContent.ToString)
            bRet = False
          End If
        End If
      End If

      If bRet Then
        If (UnMensajeDeCorreo Is Nothing) Then
          Dim strMensaje As String = TextoInformativoLog.ComponerMensaje(
            False,
            Nothing,
            "SendMailAsync Email",
            "ArgumentNullExcption",
            "CanExecute - Objeto {UnMensajeDeCorreo} Is Nothing")

          ResultadoValidacion = New ValidationResult(False, strMensaje)
          bRet = False
        Else
          If (Not UnMensajeDeCorreo.IsValid) Then
            ResultadoValidacion = New ValidationResult(False, UnMensajeDeCorreo.Validate.ErrorContent.ToString)
            bRet = False
          End If
        End If
      End If

      ' The event fires only when the result differs from the previous call. The stored value
      ' starts as True, so a first call that passes raises nothing.
      If Not campoCanExecuteAnterior.Equals(bRet) Then
        campoCanExecuteAnterior = bRet
        RaiseEvent CanExecuteChanged(Me, New EventArgs)
      End If

      Return bRet
    End Function


    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
      ' The returned task is not awaited, so this returns at once. Read the outcome from
      ' TaskStatus and ResultadoValidacion.
      EnviarElMensajeTaskAsync(ElSevidorHostSmtp, UnMensajeDeCorreo, Progress, TokenCancelacion)
    End Sub


    ''' <summary>
    ''' Libera recursos
    ''' </summary>
    ''' <param name="paramQuienMeLLama">Hay que distinguir desde donde se llama, ya que la llamada puede realizarse:
    ''' desde el usuario (paramQuienMeLLama=true) o desde el recolector de basura del sistema 
    ''' (paramQuienMeLLama=false). En las llamadas desde el recolector de basura (finalizador)
    ''' no debemos acceder a ningún objeto de forma segura, ya que el orden de finalización de estos en el GC 
    ''' no esta definido, por eso se comprueba si se ha llamado desde allí para no tocar nada.
    ''' Para saber mas: https://msdn.microsoft.com/es-es/library/ms244737(v=vs.90).aspx </param>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)
      ' The task owns both the host and the message. Both are disposed here and set to Nothing, so
      ' they must not be shared with another task.
      If Not IsDisposed Then
        'Liberación de recursos gestionados.
        If (paramQuienMeLLama) Then
          If (ElSevidorHostSmtp IsNot Nothing) Then
            If (Not ElSevidorHostSmtp.IsDisposed) Then
              ElSevidorHostSmtp.Dispose()
            End If
            ElSevidorHostSmtp = Nothing
          End If
          If (UnMensajeDeCorreo IsNot Nothing) Then
            If (Not UnMensajeDeCorreo.IsDisposed) Then
              UnMensajeDeCorreo.Dispose()
            End If
            UnMensajeDeCorreo = Nothing
          End If

        End If

        'Liberación de recursos no gestionados.
        MyBase.Dispose(True)
      End If
    End Sub


    ''' <summary>
    ''' Returns False only when the send fails or an exception is caught. A cancelled run also
    ''' returns True, so tell it apart by TaskStatus being Canceled.
    ''' </summary>
    Public Async Function EnviarElMensajeTaskAsync(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo,
                                             paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                                             paramTokenCancelacion As CancellationToken) As System.Threading.Tasks.Task(Of Boolean)

      Dim bRet As Boolean = True

      TaskStatus = System.Threading.Tasks.TaskStatus.WaitingForActivation
      IsBusy = True

      Try

        Dim estrMensajeError As String

        Try
          ' Cancellation is checked once, before sending. The token is not passed to
          ' SendMailAsync, so it has no effect once the send starts.
          If (paramTokenCancelacion <> Nothing) Then
            If (paramTokenCancelacion.IsCancellationRequested) Then
              TaskStatus = System.Threading.Tasks.TaskStatus.Canceled
              estrMensajeError = ComponerMensajeParaErrorContent(
              False,
              Nothing,
              "SendMailAsync Mensaje",
              Nothing,
              "Hilo Mensaje - Cancelado por el usuario | " + paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject)
              ResultadoValidacion = New ValidationResult(False, estrMensajeError)
              If paramProgress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = 0
                ProcentajeEvent.ValorParcial = 0
                ProcentajeEvent.Identificador = estrMensajeError
                paramProgress.Report(ProcentajeEvent)
              End If
              ' This leaves only the inner Try. The Finally still runs and clears IsBusy.
              Exit Try
            End If
          End If


          estrMensajeError = ComponerMensajeParaErrorContent(
          True,
          Nothing,
          "SendMailAsync Mensaje",
          Nothing,
          "Hilo Mensaje - Creado    | " + paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject)
          ' Valor100Por100 is the total and ValorParcial the part done: 100/0 when created, 100/50
          ' when launched, 100/100 when finished. A cancel reports 0/0.
          If paramProgress IsNot Nothing Then
            ProcentajeEvent.Valor100Por100 = 100
            ProcentajeEvent.ValorParcial = 0
            ProcentajeEvent.Identificador = estrMensajeError
            paramProgress.Report(ProcentajeEvent)
          End If


          estrMensajeError = ComponerMensajeParaErrorContent(True,
          Nothing,
          "SendMailAsync Mensaje",
          Nothing,
          "Hilo Mensaje - Lanzado   | " + paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject)
          If paramProgress IsNot Nothing Then
            ProcentajeEvent.Valor100Por100 = 100
            ProcentajeEvent.ValorParcial = 50
            ProcentajeEvent.Identificador = estrMensajeError
            paramProgress.Report(ProcentajeEvent)
          End If

          TaskStatus = System.Threading.Tasks.TaskStatus.Running
          'Se envia el mensaje y se espera a que acabe. Un envío fallido sigue por el Catch.
          Dim resultadoEnvio As ValidationResult = Await paramHostSmtp.SendMailAsync(paramUnMensajeDeCorreo)
          If Not resultadoEnvio.IsValid Then Throw New System.Net.Mail.SmtpException(resultadoEnvio.ErrorContent.ToString)

          TaskStatus = System.Threading.Tasks.TaskStatus.RanToCompletion
          estrMensajeError = ComponerMensajeParaErrorContent(True,
          Nothing,
          "SendMailAsync Mensaje",
          Nothing,
          "Hilo Mensaje - Terminado | " + paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject)
          ResultadoValidacion = New ValidationResult(True, estrMensajeError)
          If paramProgress IsNot Nothing Then
            ProcentajeEvent.Valor100Por100 = 100
            ProcentajeEvent.ValorParcial = 100
            ProcentajeEvent.Identificador = estrMensajeError
            paramProgress.Report(ProcentajeEvent)
          End If
          IsBusy = False


        Catch ex As Exception
          ' A failure also reports 100/100, so the caller must read Identificador or
          ' ResultadoValidacion to know whether the send worked.
          TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
          estrMensajeError = ComponerMensajeParaErrorContent(
          False,
          Nothing,
          "SendMailAsync - Error",
          ex.GetType.Name,
          paramUnMensajeDeCorreo?.CampoMailMessageEntidad?.Subject + Environment.NewLine + ex.Message)
          ResultadoValidacion = New ValidationResult(False, estrMensajeError)
          If paramProgress IsNot Nothing Then
            ProcentajeEvent.Valor100Por100 = 100
            ProcentajeEvent.ValorParcial = 100
            ProcentajeEvent.Identificador = estrMensajeError
            paramProgress.Report(ProcentajeEvent)
          End If
          bRet = False
          'NO LANZAMOS LA EXCEPCIÓN PARA QUE SIGA EL BUCLE EN LA METODO QUE NOS HA LLAMADO
        End Try

      Finally
        IsBusy = False
        'NO ES NECESARIO LIBERAR LA MEMORIA YA QUE SE DEJA AL RECOLECTOR
      End Try

      Return bRet

    End Function

#End Region 'Métodos

  End Class
End Namespace
