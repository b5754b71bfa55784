' Sends one mail message through an SMTP host as an awaitable task, tracking status, a busy flag
' and percentage progress in inherited members. The constructor stores the host, message, optional
' progress sink and token, and starts with an invalid "waiting" result. The public
' EnviarElMensajeTaskAsync passes the stored members to the private overload. That overload
' reports 0%, awaits SendMailAsync, then reports 100%. On an exception it also reports 100%, with
' error text, and returns a failed result.
Imports System.Threading
Imports Dll_Wpf_Email_2022.Email
Imports Dll_Wpf_UC_Libreria_2020.Util
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Task
Public Class UnHilo
    Inherits VariablesTaskBase
    Public Property ElSevidorHostSmtp As LandavelSmtpHost
    Public Property UnMensajeDeCorreo As LandavelMensajeCorreo
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' The instance has no host or message, so both properties must be set before sending.
    ''' </summary>
    Public Shared Function CreateNew() As UnHilo
        Return New UnHilo()
    End Function
    Public Sub New(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo)
        Me.New(paramHostSmtp, paramUnMensajeDeCorreo, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Omitting the token gives the default CancellationToken.
    ''' </summary>
    Public Sub New(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo, Optional paramProgress As IProgress(Of PorcentajeRealizadoEventArgs) = Nothing, Optional paramTokenCancelacion As CancellationToken = Nothing)
        Me.New()
        ElSevidorHostSmtp = paramHostSmtp
        UnMensajeDeCorreo = paramUnMensajeDeCorreo
        Me.Progress = paramProgress
        Me.TokenCancelacion = paramTokenCancelacion
        ' The message must not be Nothing because its subject is read here. The result stays
        ' invalid with "Esperando" plus the subject until a send replaces it.
        ResultadoValidacion = New System.Windows.Controls.ValidationResult(False, " Esperando " & paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject)
    End Sub

#Region "TaskAsync"
    'Región , es una opción de agrupación si se usa Code Map puede dar mucho juego
    Public Async Function EnviarElMensajeTaskAsync() As System.Threading.Tasks.Task(Of System.Windows.Controls.ValidationResult)
        ResultadoValidacion = Await EnviarElMensajeTaskAsync(ElSevidorHostSmtp, UnMensajeDeCorreo, Me.Progress, Me.TokenCancelacion)
        Return ResultadoValidacion
    End Function
    Private Async Function EnviarElMensajeTaskAsync(paramHostSmtp As LandavelSmtpHost, paramUnMensajeDeCorreo As LandavelMensajeCorreo, paramProgress As IProgress(Of PorcentajeRealizadoEventArgs), paramTokenCancelacion As CancellationToken) As System.Threading.Tasks.Task(Of System.Windows.Controls.ValidationResult)

        ' Status moves from WaitingForActivation to Running, then ends as RanToCompletion or
        ' Faulted.
        TaskStatus = System.Threading.Tasks.TaskStatus.WaitingForActivation
        IsBusy = True
        Try
            TaskStatus = System.Threading.Tasks.TaskStatus.Running
            ' The text sent with each progress report pads the status name to 15 characters,
            ' followed by the subject.
            Dim identificador = ComponerMensajeParaErrorContent(True, Nothing, "Ejecutándose un Hilo", Nothing, $"{TaskStatus,-15} - {paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject} ")
            campoPorcentajeTareaRealizada = 0
            campoPorcentajeValor100x100Trabajo = 100
            ' Reports 0 of 100. The same inherited ProcentajeEvent object is reused for every
            ' report.
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = identificador
                Me.Progress.Report(ProcentajeEvent)
            End If

            Thread.Sleep(50)

            ' Whatever validation result the host returns becomes the method's return value on
            ' success.
            ResultadoValidacion = Await paramHostSmtp.SendMailAsync(paramUnMensajeDeCorreo)


            TaskStatus = System.Threading.Tasks.TaskStatus.RanToCompletion
            identificador = ComponerMensajeParaErrorContent(True, Nothing, "Ejecutándose un Hilo", Nothing, $"{TaskStatus,-15} - {paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject} ")
            ' Reports 100 of 100 after the send finishes.
            campoPorcentajeTareaRealizada = 100
            campoPorcentajeValor100x100Trabajo = 100
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = identificador
                Me.Progress.Report(ProcentajeEvent)
            End If

            Thread.Sleep(50)

        Catch ex As Exception
            ' A failure still reports 100 of 100, so progress reaches completion either way. The
            ' text carries the exception message.
            Dim identificador = ComponerMensajeParaErrorContent(False, Nothing, "Ejecutándose un Hilo", Nothing, $"Error en el hilo - {TaskStatus} - {paramUnMensajeDeCorreo.CampoMailMessageEntidad.Subject} - {ex.Message} ")
            campoPorcentajeTareaRealizada = 100
            campoPorcentajeValor100x100Trabajo = 100
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = identificador
                Me.Progress.Report(ProcentajeEvent)
            End If

            Thread.Sleep(50)

            TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            ' Replaces any earlier result with an invalid one holding the exception message.
            ResultadoValidacion = New System.Windows.Controls.ValidationResult(False, ex.Message)
        Finally
            ' IsBusy is cleared on both the success and failure paths.
            IsBusy = False
        End Try
        Return ResultadoValidacion
    End Function
#End Region

End Class
