Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Dll_Wpf_UC_Libreria_2020.UC_Wpf_BotonesAceptarCancelarTerminar
Imports Dll_Wpf_UC_Libreria_2020.Util.Ini
Imports Dll_Wpf_UC_Libreria_2020.Util.Net.ValidationRule
Imports Dll_Wpf_Email_2022.Email
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros


Public Class UC_MailFicheros

    '############
    ' $Begin SavingMemento
    ' Zona de guardar / recuperar los datos del objeto

    Private Const FOLDER_ENTRY As String = "FolderEntry"

    ''' <summary>
    ''' These are the INI key names. Changing one loses the value saved under the old key.
    ''' </summary>
    Private Const DESTINATARIO_CUENTA_CORREO As String = "DestinatarioMensajeCuentaCorreo"
    Private Const TEXTO_SUBJECT As String = "TextoFijoSubject"

    ' $End SavingMemento
    '############

    '############
    ' $Begin UserControl Events
    ' UserControl Eventos exteriores

    Private Shared ReadOnly ZBotonAceptarPulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonAceptarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_MailFicheros))

    ''' <summary>
    ''' The RaiseEvent block is empty, so these routed events bubble only when raised through the
    ''' ZOn… methods.
    ''' </summary>
    Public Custom Event ZBotonAceptarPulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonAceptarPulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonAceptarPulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Protected Sub ZOnZBotonAceptarPulsado()
        Me.RaiseEvent(New RoutedEventArgs(ZBotonAceptarPulsadoEvent))
    End Sub

    Private Shared ReadOnly ZBotonClosePulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonClosePulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_MailFicheros))

    Public Custom Event ZBotonClosePulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonClosePulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonClosePulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Protected Sub ZOnBotonClosePulsado()
        Me.RaiseEvent(New RoutedEventArgs(ZBotonClosePulsadoEvent))
    End Sub

    Private Shared ReadOnly ZBotonCancelarPulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonCancelarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_MailFicheros))

    Public Custom Event ZBotonCancelarPulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonCancelarPulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonCancelarPulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Protected Sub ZOnZBotonCancelarPulsado()
        Me.RaiseEvent(New RoutedEventArgs(ZBotonCancelarPulsadoEvent))
    End Sub

    Private Shared ReadOnly ZProcesoTaskTerminadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZProcesoTaskTerminado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_MailFicheros))

    Public Custom Event ZProcesoTaskTerminado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZProcesoTaskTerminadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZProcesoTaskTerminadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Protected Sub ZOnZProcesoTaskTerminado()
        Me.RaiseEvent(New RoutedEventArgs(ZProcesoTaskTerminadoEvent))
    End Sub

    ' $End UserControl Events
    '############


#Region "$CONSTRUCTOR $Events EXTERNOS "
    ' Constructor y Eventos Externos

    Sub New()

        ' Llamada necesaria para diseñador.
        Me.InitializeComponent()

        ' Añadir cualquier inicialización después de la llamada a InitializeComponent().
        Me.Uc_InformaProcesoTask.ZSpellCheck = False
        Me.textBoxDestinatarioMensajeCuentaCorreo.ZSpellCheck = False
        Me.textBoxTextoFijoDelSubject.ZSpellCheck = False

        ' Loading comes before validation so that the remembered values decide the first button
        ' state and the first message.
        Me.LoadMemento()
        Me.ValidacionDatosFormulario()


    End Sub

    ' $Start Recuperar / Guardar datos del control
    ' Recuperamos datos 

    Public Sub SaveMemento()

        Try

            ' Codigo para Interface IDisposable
            ' Cuando usamos 'Using'
            ' Los objetos utiizados que implementen 'Idispossable'
            ' Se llamará automáticamente al final del bloque 
            ' Al método Dispose() , donde liberaremos los objetos instanciados

            Dim nameApp As String = Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            ' The INI section is the declaring class name, and the file name comes from the module
            ' name without its extension. Renaming the class or the assembly makes the saved
            ' values unreachable.
            Dim nameSection As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using fIni As New IniFile(nameApp)
                fIni.WriteValue(nameSection, FOLDER_ENTRY, Me.UCFolderEntry.ZText)

                fIni.WriteValue(nameSection, DESTINATARIO_CUENTA_CORREO, Me.textBoxDestinatarioMensajeCuentaCorreo.ZText)
                fIni.WriteValue(nameSection, TEXTO_SUBJECT, Me.textBoxTextoFijoDelSubject.ZText)

                fIni.Flush()

            End Using

        Catch ex As Exception
            ' Informa Error
            Using InfoFallo As New StringWriter()
                InfoFallo.WriteLine("---")
                InfoFallo.WriteLine("Ocurrió durante el proceso de escritura de datos de 'INI' ")
                InfoFallo.WriteLine(ex.Message)
                InfoFallo.WriteLine(" /Eof")
                InfoFallo.Flush()
                ' Unlike loading, a write failure is rethrown, and the original exception is kept
                ' as the inner exception.
                Throw New Exception(InfoFallo.ToString, ex)
            End Using
        End Try
    End Sub

    Public Sub LoadMemento()
        Try
            Dim nameApp As String = Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            ' This must build the same file and section names as SaveMemento, or the values saved
            ' there are not found here.
            Dim nameSection As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using fIni As New IniFile(nameApp)
                Me.UCFolderEntry.ZText = fIni.GetString(nameSection, FOLDER_ENTRY, String.Empty)
                Me.textBoxDestinatarioMensajeCuentaCorreo.ZText = fIni.GetString(nameSection, DESTINATARIO_CUENTA_CORREO, String.Empty)
                Me.textBoxTextoFijoDelSubject.ZText = fIni.GetString(nameSection, TEXTO_SUBJECT, String.Empty)

            End Using

        Catch ex As Exception
            ' Informa Error
            Using InfoError As New StringWriter()
                InfoError.WriteLine("---")
                InfoError.WriteLine("Ocurrió durante el proceso de Lectura de datos de 'INI' ")
                InfoError.WriteLine(ex.Message)
                InfoError.WriteLine(" /Eof")
                InfoError.Flush()
                ' A read failure is only logged, so a missing or broken INI file never stops the
                ' control from being built.
                My.Application.WriteEntryWarning(InfoError.ToString)
            End Using
        End Try

    End Sub

#End Region

#Region "$EventosPropios del Control"

    ' Aquí Codigo EventosCreados
    ' Eventos de los otros Controles de Usuario del XAML
    Private Sub ControlBotonesAceptarCancelarTerminar_ZBotonAceptarPulsado(sender As Object, e As RoutedEventArgs)
        '  #### Codigo del UserControl.  ####
        '  ------ Inicio
        Me.AccionButtonAceptar()
        ' ------- Fin

        e.Handled = True

    End Sub

    ''' <summary>
    ''' Marking the child's event handled stops it from bubbling further. Outside code hears only
    ''' this control's own events.
    ''' </summary>
    Private Sub ControlBotonesAceptarCancelarTerminar_ZBotonCancelarPulsado(sender As Object, e As RoutedEventArgs)
        '  #### Codigo del UserControl.  ####
        '  ------ Inicio
        Me.AccionButtonCancelar()
        ' ------- Fin

        e.Handled = True

    End Sub

    Private Sub ControlBotonesAceptarCancelarTerminar_ZBotonClosePulsado(sender As Object, e As RoutedEventArgs)
        '  #### Codigo del UserControl.  ####
        '  ------ Inicio
        Me.AccionButtonTerminar()
        ' ------- Fin

        e.Handled = True

    End Sub

    Private Sub UCFolderEntry_ZTextChanged(sender As Object, e As TextChangedEventArgs) Handles UCFolderEntry.ZTextChanged
        ' Validar los datos del formulario
        Me.ValidacionDatosFormulario()
    End Sub

    Private Sub DirectorioChanged(sender As Object, e As RoutedEventArgs) Handles UCFolderEntry.ZValueChanged
        If String.IsNullOrWhiteSpace(Me.UCFolderEntry.ZText) Then
            ' Esta vacio, no hacemos nada mas
            Return
        End If

        ' Existe ¿es un Folder?
        Try
            ' Informamos ...
            Dim di As New DirectoryInfo(Me.UCFolderEntry.ZText)

            ' GetFiles also counts only top-level files. If the path cannot be read, the error
            ' branch reports it instead of throwing.
            Me.SetMensaje = String.Format(" Directorio [{0}].  Numero Ficheros [{1}]", di.Name, di.GetFiles.Count)
            Me.ValidacionDatosFormulario()

        Catch ex As Exception
            Me.SetErrror = String.Format(" El directorio [{0}] tiene problemas", Me.UCFolderEntry.ZText)
        End Try

    End Sub

    Private Sub TextBoxDestinatarioMensajeCuentaCorreo_ZValueChanged(sender As Object, e As RoutedEventArgs) Handles textBoxDestinatarioMensajeCuentaCorreo.ZValueChanged
        ' Validar los datos del formulario
        Me.ValidacionDatosFormulario()
    End Sub

    Private Sub TextBoxTextoFijoDelSubject_ZValueChanged(sender As Object, e As RoutedEventArgs) Handles textBoxTextoFijoDelSubject.ZValueChanged
        ' Validar los datos del formulario
        Me.ValidacionDatosFormulario()
    End Sub


#End Region

#Region "$Metodos Publicos"

    Public Sub Reset()
        ' Estado Inicial del control
        Me.UCFolderEntry.ZText = String.Empty

        Me.textBoxDestinatarioMensajeCuentaCorreo.ZText = String.Empty
        Me.textBoxTextoFijoDelSubject.ZClear()

        Me.Uc_InformaProcesoTask.ZClear()

        ' Inicial disables sending until validation passes again.
        Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.Inicial
        Me.ClearErrror()

    End Sub

#End Region

#Region "$Metodos Privados"

    ''' <summary>
    ''' All checks run even after one fails, so the user sees every missing item at once. The save
    ''' button is enabled only when all of them pass.
    ''' </summary>
    Private Sub ValidacionDatosFormulario()

        ClearErrror()
        ' Suponemos que todos los datos son correctos
        Dim esCorrecto = True
        Dim numeroFicheros As Integer
        Dim sMensaje As String

        ' Informacion para el usario del porque esta mal
        Using infoFail As New StringWriter(Globalization.CultureInfo.CurrentCulture)
            ' Suponemos que tiene ficheros  NO Null and !Empty
            ' Donde buscar datos
            If String.IsNullOrWhiteSpace(Me.UCFolderEntry.ZText) Then
                ' Entonces seguro que es incorrecto el dato final
                esCorrecto = False
                ' ¿Mensaje para el usuario?
                infoFail.WriteLine("FALTA - La carpeta donde se buscan los ficheros adjuntos ")

            Else
                ' Comprobamos que el directorio tenga ficheros
                Try
                    Dim di As New DirectoryInfo(Me.UCFolderEntry.ZText)
                    ' Si Tiene mas de un fichero , damos por bueno
                    numeroFicheros = If(di.Exists, di.EnumerateFiles.Count, 0)
                Catch ex As Exception
                    ' Una ruta no válida o una carpeta que no se puede leer cuenta como sin ficheros
                    numeroFicheros = 0
                End Try
                ' EnumerateFiles counts only top-level files. A folder that does not exist counts
                ' as 0, which avoids the exception that enumerating it would throw.
                If numeroFicheros = 0 Then
                    ' ¿Mensaje para el usuario?
                    infoFail.WriteLine("FALTA - La carpeta donde se buscan los ficheros adjuntos NO tiene ficheros ")
                    esCorrecto = False
                Else
                    ' Ok!
                End If

            End If

            ' Suponemos que la [Dirección destino Email] No es Null and !Empty
            If String.IsNullOrWhiteSpace(Me.textBoxDestinatarioMensajeCuentaCorreo.ZText) Then
                ' Entonces seguro que es incorrecto el dato final
                esCorrecto = False
                infoFail.WriteLine("FALTA - El correo del destinatario de los mensajes")
                ' Notar que no continuamos con la Comprobación
                ' Por que si no, te saldrian 2 warning, por desestructurar
            Else
                ' Nos vale para verificar que "cuenta@dominio.xxx" y "cuenta@subdominio.dominio.xxx" son correctos

                ' Validamos el 'correo electrónico'
                Using rulMail As New CorreoElectronicoValidationRule()
                    Dim result As ValidationResult = rulMail.Validate(Me.textBoxDestinatarioMensajeCuentaCorreo.ZText, Globalization.CultureInfo.CurrentCulture)
                    If Not result.IsValid Then
                        esCorrecto = False
                        ' The rule's ErrorContent becomes the text shown to the user for a badly
                        ' formed address.
                        infoFail.WriteLine(result.ErrorContent.ToString)
                    End If
                End Using
            End If

            ' Por ultimo, ha de tener 
            If textBoxTextoFijoDelSubject Is Nothing OrElse
                    String.IsNullOrWhiteSpace(Me.textBoxTextoFijoDelSubject.ZText) Then
                ' Entonces seguro que es incorrecto el dato final
                esCorrecto = False

                infoFail.WriteLine("FALTA - Un texto fijo para el [Subject / Asunto] de los mensajes")
            End If

            'Cerramos/ limpiamos los datos
            infoFail.Flush()
            sMensaje = infoFail.ToString
        End Using

        ' This guards against validation running before the button control exists. In that case
        ' only the message text is built.
        If Not ControlBotonesAceptarCancelarTerminar Is Nothing Then
            ' Si es Ok 
            If esCorrecto Then
                Using infoOk As New StringWriter(Globalization.CultureInfo.CurrentCulture)
                    ' Because the writer was built with CurrentCulture, the file count is
                    ' formatted in the user's culture.
                    infoOk.WriteLine("Correcto - La carpeta tiene [{0}] ficheros", numeroFicheros)
                    infoOk.WriteLine("Correcto - La dirección de correo del remitente está bien formada")
                    infoOk.WriteLine("Correcto - Existe un texto fijo para el subject")
                    'Cerramos/ limpiamos los datos
                    infoOk.Flush()
                    sMensaje = infoOk.ToString
                End Using

                ' Comunicado
                Me.SetMensaje = sMensaje

                ' Activo para poder guardar
                Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.PreparadoGrabar

            Else
                ' Informamos Error y mensaje de que no puede guardar
                Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.Inicial
                ' .. de alguna forma ponemos el Boton 'Continuar procesando' INACTIVO
                Me.SetErrror = sMensaje
            End If


        End If


    End Sub
    ''' <summary>
    ''' HacerTarea returns at its first Await, so ZBotonAceptarPulsado is raised while the sending
    ''' is still running, not after it.
    ''' </summary>
    Private Sub AccionButtonAceptar()
        ' Ha pulsado el boton "Ejectuar"
        ' Lanzar tarea ó mandar hacer la tarea
        Me.HacerTarea()

        ' Avisamos a quien usa este control de usuario
        Me.ZOnZBotonAceptarPulsado()
    End Sub

    Private Sub AccionButtonCancelar()
        ' Ha pulsado el boton "Cancel la Tarea"
        ' Parar la tarea que ya se haya iniciado

        ' Cancelar el Proceso en marcha
        Try
            ' The source is disposed in the Finally of HacerTarea, and Cancel on a disposed source
            ' throws ObjectDisposedException. That is why this exception is caught and ignored.
            Me.sourceCancellationToken.Cancel()
        Catch e As ObjectDisposedException
            ' No tiene que hacer nada , por que el token se ha eliminado
        End Try

        ' Avisamos a quien usa este control de usuario
        Me.ZOnZBotonCancelarPulsado()

    End Sub

    Private Sub AccionButtonTerminar()
        ' Ha pulsado el boton de 'Terminar'

        Me.ZOnBotonClosePulsado()

    End Sub

    ''' <summary>
    ''' This is Async Sub, so the caller gets control back at the first Await. Every failure is
    ''' caught here, and the Finally always resets the buttons and raises ZProcesoTaskTerminado,
    ''' whether the run succeeded, failed or was cancelled.
    ''' </summary>
    Private Async Sub HacerTarea()
        Me.SetMensaje = "Iniciando la tarea"
        ' A new run starts counting late progress reports again.
        Me.semaforoTerminado = False
        Me.contador = 0
        ' Each run gets its own source, replacing the one from the field initializer. The Finally
        ' disposes it, so a Cancel after the run ends hits a disposed source.
        Me.sourceCancellationToken = New CancellationTokenSource()
        Dim token As CancellationToken = Me.sourceCancellationToken.Token

        Try
            ' Datos del servidor SMTP
            Dim hostEntidad As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
            hostEntidad.LoadMemento()
            If Not hostEntidad.IsValid Then
                ' A Nothing result from the dialog does not equal True, so settings are saved only
                ' when the dialog is accepted.
                Dim resultado As Boolean? = hostEntidad.ShowDialog()
                If resultado = True Then hostEntidad.SaveMemento()
            End If
            ' This is checked again after the dialog so that a closed or cancelled dialog ends the
            ' run through the Catch, which shows the message.
            If Not hostEntidad.IsValid Then
                Throw New ArgumentException("El servidor SMTP no es valido")
            End If
            Dim hostSmtp As New LandavelSmtpHost(hostEntidad)

            ' Destinatario de los mensajes
            If String.IsNullOrWhiteSpace(Me.textBoxDestinatarioMensajeCuentaCorreo.ZText) Then
                Throw New ArgumentException("La cuenta de correo electrónico del destinatario del Mensaje no es valido")
            End If
            Dim cuentaDestinatario As New LandavelMailAddressEntidad(Me.textBoxDestinatarioMensajeCuentaCorreo.ZText)

            ' Directorio con los ficheros
            If String.IsNullOrWhiteSpace(Me.UCFolderEntry.ZText) Then
                Throw New ArgumentException("El directorio con los ficheros no es valido")
            End If
            Dim directorio As New DirectoryInfo(Me.UCFolderEntry.ZText)

            ' Texto fijo del subject
            If String.IsNullOrWhiteSpace(Me.textBoxTextoFijoDelSubject.ZText) Then
                Throw New ArgumentException("El texto fijo del subject no es valido")
            End If
            Dim textoSubject As String = Me.textBoxTextoFijoDelSubject.ZText

            Me.ObjDirectorSend = DirectorCQS.CreateNew()
            Me.ObjDirectorSend.ElSevidorHostSmtp = hostSmtp
            Me.ObjDirectorSend.CuentaCorreoDestinatario = cuentaDestinatario
            Me.ObjDirectorSend.DirectorioInicialDI = directorio
            Me.ObjDirectorSend.TextoFijoSubject = textoSubject
            Me.ObjDirectorSend.Progress = Me.progressCampo
            Me.ObjDirectorSend.TokenCancelacion = token

            ' The sending runs on a pool thread. After the Await the method continues on the UI
            ' thread, so the lines below can update the controls directly.
            Await Task.Run(Sub() Me.ObjDirectorSend.ProcesoDeEnviarEmilios())

            ' The outcome is read from the director's own TaskStatus, not from the task returned
            ' by Task.Run. A status that is not in this list shows no final message.
            Dim estado As TaskStatus = Me.ObjDirectorSend.TaskStatus
            Select Case estado
                Case TaskStatus.RanToCompletion
                    Me.Uc_InformaProcesoTask.ZActualizaDatosProcesoTerminado("¡¡ Hecho!! - Hay que esperar a que terminen los hilos")
                Case TaskStatus.Faulted
                    Me.Uc_InformaProcesoTask.ZActualizaDatosProcesoTerminado("error no controlado")
                Case TaskStatus.Canceled
                    Me.Uc_InformaProcesoTask.ZTextoInformes = "Cancelado por el usuario"
            End Select

        Catch ex As Exception
            Me.Uc_InformaProcesoTask.ZTextoInformes = ex.ToString
        Finally
            ' Disposing here ends any chance of cancelling this run later. The disposed source stays
            ' in the field, so a later Cancel throws the ObjectDisposedException that
            ' AccionButtonCancelar ignores.
            Me.sourceCancellationToken.Dispose()
            token = Nothing
            Me.semaforoTerminado = True
            Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.Inicial
            Me.ZOnZProcesoTaskTerminado()
        End Try
    End Sub

    Private WriteOnly Property SetMensaje() As String
        Set(ByVal value As String)
            ' Empty text is ignored, so the previous message stays visible.
            If String.IsNullOrWhiteSpace(value) Then
                Return
            End If
            Me.Uc_InformaProcesoTask.ZTextoInformes = value
            ' Pongo el foco para que si haya muchos datos
            ' empiece a verlos por el principio

            Me.Uc_InformaProcesoTask.ZSelectionStart = Me.Uc_InformaProcesoTask.ZText.Length
            Me.Uc_InformaProcesoTask.ZSelectionLength = 0

            Me.Uc_InformaProcesoTask.Focus()

        End Set
    End Property

    Private WriteOnly Property SetErrror() As String
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                Return
            End If
            Me.Uc_InformaProcesoTask.ZWriteEntryError(value)

        End Set
    End Property

    Private Sub ClearErrror()
        If Not Me.Uc_InformaProcesoTask Is Nothing Then
            Me.Uc_InformaProcesoTask.ZClearErrror()
        End If

    End Sub

#End Region

#Region "$Miembros (Elementos)"
    ' Aquí codigo Miembros

    Public Property ObjDirectorSend As DirectorCQS

#End Region

#Region "$HiloVariables Proceso"

    ' Que es lo que aviso, en %
    Private semaforoTerminado As Boolean = False
    Private contador As Integer = 0

    ' Nos servira porque utilizaremos un CancellationToken sources para la cancelación del Thread
    Private ReadOnly progressCampo As New Progress(Of PorcentajeRealizadoEventArgs)(
                 Sub(porcentaje)
                     ' Reports come through the UI thread's synchronization context, so some that
                     ' were posted while the sending ran can arrive after the Finally in
                     ' HacerTarea has set the flag. Only those late reports take this branch.
                     If semaforoTerminado Then
                         ' ¿Cuantos mensajes se han enviado ?

                         ' The run has ended, so the buttons stay as its Finally left them.
                         Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.Inicial

                         '########
                         ' PROGRESS BAR
                         ' Cuando el proceso ha terminado Me.semaforoTerminado = True
                         ' Comunicar a la Barra(Progress?) de progreso de que ha terminado,
                         ' Actualizamos la barra de progreso,
                         ' % será el proceso Total y composición será: El Total = Items_ya_procesado + los_no_procesado = 100%
                         contador += 1

                         ' Here the total is set from the count of sent messages and the part done
                         ' from the late reports counted so far. That makes the bar show the late
                         ' reports against what was actually sent.
                         porcentaje.Valor100Por100 = ObjDirectorSend.TotalMensajesEnviados
                         ' Evaluamos si va a terminar, sera el 100%
                         porcentaje.ValorParcial = contador

                         Me.Uc_InformaProcesoTask.ZActualizaDatos(porcentaje)

                         ' Each sent message gives at most one late report, so the final message
                         ' appears when the late reports reach TotalMensajesEnviados (the bar at
                         ' 100 %). For example, with 5 sent messages it appears on the fifth.
                         If contador >= ObjDirectorSend.TotalMensajesEnviados Then
                             ' Esperemos que sea ' ZProcesoTerminado
                             Me.Uc_InformaProcesoTask.ZActualizaDatosProcesoTerminado("¡¡ Ahora si que esta hecho!!")
                             Me.ControlBotonesAceptarCancelarTerminar.ZEstado = EstadoE.Inicial
                         End If

                     Else
                         Me.Uc_InformaProcesoTask.ZActualizaDatos(porcentaje)

                     End If
                 End Sub
        )

    ' Para poder cancelar el proceso en marcha
    Private sourceCancellationToken As New CancellationTokenSource()
#End Region


End Class
