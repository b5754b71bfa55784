' Sends every top-level file of one folder by email, one message per file, after checking the
' folder, the SMTP host and the recipient. The run searches the folder, hands the matches to
' PreparadorCQS, and builds messages from whatever files end up in that preparer's
' DirectorioParaEnviarDI. It then starts one Task per message, waits for all of them, and mails a
' summary to both the recipient and the sender. Each stage reports through Progress, writes to a
' log, and updates the inherited TaskStatus and IsBusy. CanExecute repeats the checks on the
' stored properties, and Dispose disposes the host and recipient this object was given.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Task
Imports Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas
Imports Dll_Wpf_Email_2022.Email
Imports System.Windows.Controls

''' <summary>
''' "CQS" Es la raíz de palabras que he utilizado
''' para este proyecto. Significa. Config, Query, Send
''' Es nombre único que trae un elemento
''' DirectorioCSQ
''' Director.... 
''' </summary>
Public Class DirectorCQS
    Inherits VariablesTaskBase
    Implements ICommandSencilla
#Region "Iniciar objeto"
#Region "Primary Constructor"
    ''' <summary>
    ''' Does nothing itself. Outside derived classes, an instance can only come from CreateNew or
    ''' from the full constructor, which chains here first.
    ''' </summary>
    Protected Sub New()
        'Nada
    End Sub

#End Region 'Primary Constructor
#Region "Factory Method"
    ''' <summary>
    ''' Returns an instance whose directory, host and recipient are all Nothing. CanExecute
    ''' therefore returns False, and a run stops at its first check, until those Protected Friend
    ''' properties are assigned from inside the assembly.
    ''' </summary>
    Public Shared Function CreateNew() As DirectorCQS
        Return New DirectorCQS()
    End Function
    ''' <summary>
    ''' Constructor con todas las propiedades a las que les damos un valor
    ''' </summary>
    ''' <param name="paramServidorSmtp"></param>
    ''' <param name="paramMensajeDestinatarioCuentaCorreo"></param>
    ''' <param name="paramDirectorioInicialDI"></param>
    ''' <param name="paramTextoFijoSubject"></param>
    ''' <param name="paramProgress">Interface que nos comunica el progreso de las tareas</param>
    ''' <param name="paramTokenCancelacion">Interface que nos comunica la cancelación de la tarea</param>
    Public Sub New(paramServidorSmtp As LandavelSmtpHost,
        paramMensajeDestinatarioCuentaCorreo As LandavelMailAddressEntidad,
        paramDirectorioInicialDI As DirectoryInfo,
        paramTextoFijoSubject As String,
        paramProgress As System.IProgress(Of PorcentajeRealizadoEventArgs),
        paramTokenCancelacion As CancellationToken)
        ' Chains to the empty constructor, then stores every argument as given. Nothing is
        ' validated here; the checks happen in CanExecute and at the start of each run.
        Me.New()
        Me.ElSevidorHostSmtp = paramServidorSmtp
        Me.CuentaCorreoDestinatario = paramMensajeDestinatarioCuentaCorreo
        Me.DirectorioInicialDI = paramDirectorioInicialDI
        Me.TextoFijoSubject = paramTextoFijoSubject
        Me.Progress = paramProgress
        Me.TokenCancelacion = paramTokenCancelacion
    End Sub

#End Region 'Factory Method
#End Region

#Region "Propiedades"
#Region "Properties ICommandSync"
    ''' <summary>
    ''' Raised only from CanExecute, and only when its Boolean answer differs from the one before.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged
    ''' <summary>
    ''' Holds the last answer CanExecute gave. It starts at True, so a first call that also returns
    ''' True raises no CanExecuteChanged.
    ''' </summary>
    Private campoCanExecuteAnterior As Boolean = True
#End Region 'Properties ICommandSync
    ''' <summary>
    ''' Campo con el directorio Inicial
    ''' </summary>
    ''' <returns></returns>
    Protected Friend Property DirectorioInicialDI As DirectoryInfo

    ''' <summary>
    ''' Indica si se escribe el log con la actividad
    ''' </summary>
    ''' <returns></returns>
    Public Property SeEscribeElLog As Boolean = True
    ''' <summary>
    ''' Campo con el servidor de email utilizado
    ''' </summary>
    ''' <returns></returns>
    Protected Friend Property ElSevidorHostSmtp As LandavelSmtpHost = Nothing
    ''' <summary>
    ''' Campo con el destinatario
    ''' </summary>
    ''' <returns></returns>
    Protected Friend Property CuentaCorreoDestinatario As Dll_Wpf_Email_2022.Email.LandavelMailAddressEntidad
    ''' <summary>
    ''' Campo textoSubject
    ''' </summary>
    ''' <returns></returns>
    Protected Friend Property TextoFijoSubject As String = String.Empty

    ''' <summary>
    ''' Funciona como un contador del total de correos con
    ''' ficheros enviados
    ''' </summary>
    ''' <returns></returns>
    Protected Friend ReadOnly Property TotalMensajesEnviados As Integer = 0
#End Region 'Propiedades

#Region "Metodos"

    ''' <summary>
    ''' Public entry point, also used by ExecuteTrabajo. It checks the stored properties with
    ''' CanExecute and, on failure, returns the ResultadoValidacion that CanExecute just set.
    ''' </summary>
    Public Function ProcesoDeEnviarEmilios() As System.Windows.Controls.ValidationResult
        If Not Me.CanExecute Then
            Return Me.ResultadoValidacion
        Else
            ' Passes the backing fields directly, so inside the run the parameters and the
            ' instance properties refer to the same host, recipient and directory.
            Return ProcesoDeEnviarEmilios(_ElSevidorHostSmtp, _CuentaCorreoDestinatario, _DirectorioInicialDI, _TextoFijoSubject, Me.Progress, Me.TokenCancelacion)
        End If
    End Function
    ''' <summary>
    ''' Función que recibe un servidor Smtp como parámetro
    ''' Recibe una cuenta de correo
    ''' Busca en un directorio inicial ficheros, (Los recolecta en un directorio y
    ''' los manda con el servidor de email recibido por argumento
    ''' </summary>
    ''' <param name="paramServidorSmtp">Servidor Email correctamente cargado los parámetros</param>
    ''' <param name="paramMensajeDestinatarioCuentaCorreo">Correo de destino válido al que se manda mensaje</param>
    ''' <param name="paramDirectorioInicialDI">Directorio inicial donde están los ficheros para recolectar</param>
    ''' <param name="paramTextoFijoSubject">Texto descriptivo que se añade al Subject de los emilios</param>
    ''' <param name="paramProgress">Interface que nos comunica el progreso de las tareas</param>
    ''' <param name="paramTokenCancelacion">Interface que nos comunica la cancelación de la tarea</param>
    ''' <returns></returns>
    Private Function ProcesoDeEnviarEmilios(
                                    paramServidorSmtp As LandavelSmtpHost,
                                    paramMensajeDestinatarioCuentaCorreo As LandavelMailAddressEntidad,
                                    paramDirectorioInicialDI As DirectoryInfo,
                                    paramTextoFijoSubject As String,
                                    paramProgress As System.IProgress(Of PorcentajeRealizadoEventArgs),
                                    paramTokenCancelacion As CancellationToken) As System.Windows.Controls.ValidationResult

        ' Marks the object as waiting and busy before anything is checked. Every failing check
        ' below sets Faulted and clears IsBusy before it returns.
        Me.TaskStatus = System.Threading.Tasks.TaskStatus.WaitingForActivation
        Me.IsBusy = (True)
        ' Repeats the stored-property validation. Below it the same checks are made again on the
        ' parameters, in this order: directory Nothing, directory missing on disk, directory with
        ' no files, host Nothing, host invalid, recipient Nothing.
        If Not Me.CanExecute Then
            Return Me.ResultadoValidacion
        End If
        Dim elMensaje As String
        'Comprobaciones de los parámetros
        If (paramDirectorioInicialDI Is Nothing) Then
            ' The error text names the declaring type, DirectorCQS, together with an
            ' exception-style label. The resulting string becomes the ErrorContent of the failed
            ' ValidationResult.
            elMensaje = ComponerMensajeParaErrorContent(
                                         False,
                                         Nothing,
                                         MethodBase.GetCurrentMethod().DeclaringType.Name,
                                         "ArgumentNullExcption",
                                         "Parámetro {DirectorioInicialDI} Is Nothing | "
                        )
            Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If
        ' Exists is read from the DirectoryInfo passed in, so a folder deleted after validation is
        ' caught here rather than later during the search.
        If Not paramDirectorioInicialDI.Exists Then
            elMensaje = ComponerMensajeParaErrorContent(
                                         False,
                                         Nothing,
                                         MethodBase.GetCurrentMethod().DeclaringType.Name,
                                         "DirectoryNotFoundException",
                                         "Parámetro {DirectorioInicialDI} No existe en el disco | "
                )
            Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If

        ' GetFiles without arguments lists only the files directly inside the folder, matching the
        ' non-recursive search below. For example, a folder holding only subfolders fails this
        ' check.
        If (paramDirectorioInicialDI.GetFiles.Count = 0) Then
            elMensaje = ComponerMensajeParaErrorContent(
                                     False,
                                     Nothing,
                                     MethodBase.GetCurrentMethod().DeclaringType.Name,
                                     "FileNotFoundException",
                                     "Parámetro {DirectorioInicialDI} No contiene ningún fichero| "
                    )
            Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If

        ' The host is checked only after the folder checks pass, so a run with both a bad folder
        ' and a missing host reports only the folder error.
        If paramServidorSmtp Is Nothing Then
            Dim elMensajeError As String = ComponerMensajeParaErrorContent(
                                         False,
                                         Nothing,
                                         MethodBase.GetCurrentMethod().DeclaringType.Name,
                                         "ArgumentNullExcption",
                                         "Parámetro {ElSevidorHostSmtp} Is Nothing | "
                )
            Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensajeError
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If

        ' IsValid decides the outcome, while the message text comes from Validate on the
        ' instance's ElSevidorHostSmtp. On the public path this is the same object as the
        ' parameter.
        If Not paramServidorSmtp.IsValid Then
            Me.ResultadoValidacion = New ValidationResult(False,
                                            ElSevidorHostSmtp.Validate.ErrorContent.ToString
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If
        ' A missing recipient is the last check. Once it passes, every argument the sending stage
        ' relies on is present.
        If paramMensajeDestinatarioCuentaCorreo Is Nothing Then
            Dim elMensajeError As String = TextoInformativoLog.ComponerMensaje(
                                         False,
                                         Nothing,
                                         "SendMailAsync Email",
                                         "ArgumentNullExcption",
                                         "CanExecute - Objeto {CuentaCorreoDestinatario} Is Nothing"
                )
            Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensajeError
                                            )
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return Me.ResultadoValidacion
        End If


        ' A blank or whitespace-only subject text becomes empty. It is then interpolated into
        ' every subject and body without further checks.
        If String.IsNullOrWhiteSpace(paramTextoFijoSubject) Then
            paramTextoFijoSubject = String.Empty
        End If

        ' Names the log after the declaring type. For this class the name is
        ' "InformeLogDirectorCQS".
        Dim elNombreLog As String = $"InformeLog{MethodBase.GetCurrentMethod().DeclaringType.Name}"
        Dim elLogSencillo As ILogSencillo2020
        ' When logging is off, a LogSencillo2020Null is used in its place, so every later
        ' WriteEntry and Close call needs no extra branch.
        If (Me.SeEscribeElLog) Then
            elLogSencillo = New LogSencillo2020(elNombreLog)
        Else
            elLogSencillo = New LogSencillo2020Null()
        End If
        '-----------------------------------------------------------
        'Generamos el fichero Leeme
        Using elGeneradorFicheroLeeme As GeneradorFicheroLeeme = New GeneradorFicheroLeeme(DirectorioInicialDI)
            ' Runs before the search starts. It uses the instance's DirectorioInicialDI, which on
            ' the public path is the same folder as the parameter.
            elGeneradorFicheroLeeme.GrabarFicheroLeeme()
        End Using
        '-----------------------------------------------------------
        ' Deberíamos haber hecho una carpeta para los ficheros menores de 5Mb
        ' Objeto para guardar los ficheros buscados en la Búsqueda
        '-----------------------------------------------------------
        Dim listaDeFicherosConRuta As New List(Of FileInfo)
        ' Creamos unas opciones por defecto para hacer la búsqueda
        Using opcionesOficiales As OpcionesDeBusquedaVO = New OpcionesDeBusquedaVO With {
                    .PermitirBusquedasRecursivasEnSubdirectorios = False,
                    .PermitirDirectoriosRaizDeUnidades = False,
                    .PermitirDirectoriosVacios = False,
                    .PermitirDirectoriosReadOnly = True,
                    .PermitirDirectoriosOcultos = False,
                    .PermitirDirectoriosQueNoExistenEnDisco = False,
                    .PermitirFicherosVacios = False,
                    .PermitirFicherosReadOnly = True,
                    .PermitirFicherosOcultos = False,
                    .PermitirFicherosQueNoExistenEnDisco = False
                }
            ' The same report-and-log block is repeated at every stage: set the fields of the
            ' shared ProcentajeEvent, report it if Progress is set, write the message to the log,
            ' then pause for 50 ms.
            elMensaje = "Iniciado - Opciones de búsqueda de ficheros establecidas"
            ' Here 0 of 100 reports a stage change rather than a real fraction. The per-file loops
            ' below switch the scale to the file count.
            campoPorcentajeTareaRealizada = 0
            campoPorcentajeValor100x100Trabajo = 100
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            elLogSencillo.WriteEntryInfo(elMensaje)
            ' The pauses add up. With 12 prepared files, the build, launch and result loops alone
            ' sleep 12 × 3 × 50 ms = 1.8 s on the calling thread.
            Thread.Sleep(50)
            ' Running is set only after the search options exist and the first report has gone
            ' out.
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Running
            '--------------------------------------------------
            ' Realizamos pequeñas búsquedas de ficheros 
            ' Si encontramos ficheros de más de 5Mb los partimos en ficheros menores menores de 5Mb.
            ' Si encontramos un ficheros cumpliendo el patrón los comprimimos en zip, y cambiamos la extensión.
            '---------------------------------------------------
            Using miBusquedaVariable As BuscarFicherosCqsTask = New BuscarFicherosCqsTask(opcionesOficiales, paramDirectorioInicialDI, paramProgress, paramTokenCancelacion)
                ' Runs the search on the calling thread with the options above: only top-level
                ' files, leaving out empty and hidden files and keeping read-only ones. It shares
                ' the caller's progress and cancellation token.
                miBusquedaVariable.ExecuteTrabajo()
                listaDeFicherosConRuta = miBusquedaVariable.ListaFicherosOfFileInfo
                ' The ",5:N0" format pads the count to five characters with group separators. For
                ' example, 7 becomes "    7".
                elMensaje = $"Finalizada Búsqueda - Encontrados [{miBusquedaVariable.ListaFicherosOfFileInfo.Count,5:N0}] ficheros."
                campoPorcentajeTareaRealizada = 0
                campoPorcentajeValor100x100Trabajo = 100
                If Me.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = elMensaje
                    Me.Progress.Report(ProcentajeEvent)
                End If
                elLogSencillo.WriteEntryInfo(elMensaje)
                Thread.Sleep(50)
            End Using
        End Using

        ' The search can return nothing even though the folder has files, for instance when every
        ' file is empty or hidden under the options above. That case ends as Faulted.
        If listaDeFicherosConRuta.Count = 0 Then
            elMensaje = $"No hay ficheros en el directorio inicial. No se pueden mandar un fichero que no existe por correo electrónico"
            campoPorcentajeTareaRealizada = 0
            campoPorcentajeValor100x100Trabajo = 100
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            elLogSencillo.WriteEntryInfo(elMensaje)
            Thread.Sleep(50)
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return New ValidationResult(False, elMensaje)
        End If

        '-----------------------------------------------------------------------------
        ' Copiamos los ficheros seleccionados en la carpeta de envío
        '-----------------------------------------------------------------------------
        ' Creamos el directorio
        ' Copiamos los ficheros menores a 5Mbm aptos, los copiamos tal cual.
        ' Los que sean mayores de 5 Mb, los partimos en ficheros de 5MB
        '-----------------------------------------------------------------------------
        Using miPreparadorCQS As PreparadorCQS = New PreparadorCQS(listaDeFicherosConRuta, Me.SeEscribeElLog, paramProgress, paramTokenCancelacion)
            ' The preparer gets the search results, the logging switch, the progress reporter and
            ' the cancellation token. It runs to the end before its TaskStatus is inspected.
            miPreparadorCQS.ExecuteTrabajo()
            ' A cancel during the search or the preparation ends the run here, before any send.
            If miPreparadorCQS.TaskStatus = System.Threading.Tasks.TaskStatus.Canceled Then
                ' On cancellation the preparer's own ErrorContent becomes the progress and log
                ' text, and its ValidationResult is returned unchanged.
                elMensaje = miPreparadorCQS.ResultadoValidacion.ErrorContent.ToString
                campoPorcentajeTareaRealizada = 0
                campoPorcentajeValor100x100Trabajo = 100
                If Me.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = elMensaje
                    Me.Progress.Report(ProcentajeEvent)
                End If
                elLogSencillo.WriteEntryInfo(elMensaje)
                Thread.Sleep(50)
                Me.TaskStatus = System.Threading.Tasks.TaskStatus.Canceled
                Me.IsBusy = (False)
                Return miPreparadorCQS.ResultadoValidacion
            End If
            ' The search results are replaced, so from here on the list holds the prepared files,
            ' not the originals. The two counts can differ.
            listaDeFicherosConRuta.Clear()
            '------------
            Dim listaDeFicherosParaEnviar As FileInfo() = miPreparadorCQS.DirectorioParaEnviarDI.GetFiles
            For Each elFicheroParaEnviar As FileInfo In listaDeFicherosParaEnviar
                listaDeFicherosConRuta.Add(elFicheroParaEnviar)
            Next
            '----
            If listaDeFicherosConRuta.Count = 0 Then
                ' Reached when preparation left the output folder empty. Like the empty-search
                ' case, it ends as Faulted before any message is built.
                elMensaje = $"No hay ficheros en el para enviar. No se pueden mandar un fichero que no existe por correo electrónico"
                campoPorcentajeTareaRealizada = 0
                campoPorcentajeValor100x100Trabajo = 100
                If Me.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = elMensaje
                    Me.Progress.Report(ProcentajeEvent)
                End If
                elLogSencillo.WriteEntryInfo(elMensaje)
                Thread.Sleep(50)
                Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
                Me.IsBusy = (False)
                Return New ValidationResult(False, elMensaje)
            End If
        End Using


        ' Los que soy mayores de 5 Mb, los partimos en ficheros de 5MB
        '-----------------------------------------------------------------------------
        ' Enviamos los correos uno a uno
        '-----------------------------------------------------------------------------
        Dim elRemitente As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramServidorSmtp.GetSmtpHostEntidad.GetMailAddress)
        ' Starts at 0 and is incremented before use, so subjects are numbered 1 to N while the
        ' array slot is elIndice - 1.
        Dim elIndice As Integer = 0
        Dim elTotalAEnviar As Integer = listaDeFicherosConRuta.Count
        Dim ListadoDeTareas() As Task
        Dim ListaDeHilos() As UnHilo
        ' ReDim takes the upper bound, so with 12 files both arrays cover slots 0 to 11. The
        ' empty-list checks above keep the bound from reaching -1.
        ReDim ListadoDeTareas(listaDeFicherosConRuta.Count - 1)
        ReDim ListaDeHilos(listaDeFicherosConRuta.Count - 1)
        '---------------------------------------
        ' Creamos todos los hilos - Cada hilo es una tarea asincrona dentro de un hilo o Task
        For Each elFicheroAEnviar As FileInfo In listaDeFicherosConRuta
            elIndice += 1
            Dim elMensajeEntidad As LandavelMensajeCorreoEntidad = LandavelMensajeCorreoEntidad.CreateNew
            elMensajeEntidad.AddFrom(elRemitente)
            elMensajeEntidad.AddTo(paramMensajeDestinatarioCuentaCorreo)
            '-----------
            '  Cuerpo del mensaje
            ' Añadimos el fichero a enviar en el mensaje
            Dim elAdjuntoMensaje As LandavelAdjuntoMensaje = New LandavelAdjuntoMensaje(elFicheroAEnviar)
            elMensajeEntidad.AddAttachments(elAdjuntoMensaje.NombreFicheroAdjuntoFI)
            '------------------------------------
            ' Subject
            ' Establecemos el nombre del envio 
            Dim elSubjectEmilio As String = $"LANDAVEL32_Fichero [{elIndice,5:N0}] de [{elTotalAEnviar,5:N0}] - {elFicheroAEnviar.Name} - {paramTextoFijoSubject} "
            elMensajeEntidad.Subject = elSubjectEmilio

            '-------------------------------------
            ' Body 
            Using writer As New StringWriter()
                ' The body repeats the numbering and adds the file name, its size in bytes from
                ' FileInfo.Length, the recipient and the sender, one per line.
                writer.WriteLine($"Enviado Fichero [{elIndice,5:N0}] de [{elTotalAEnviar,5:N0}]")
                writer.WriteLine(paramTextoFijoSubject)
                writer.WriteLine($"FicheroAdjunto - Nombre       [{elFicheroAEnviar.Name}]")
                writer.WriteLine($"FicheroAdjunto - Tamaño       [{elFicheroAEnviar.Length}]")
                writer.WriteLine($"Destinatario   [{paramMensajeDestinatarioCuentaCorreo.ToString}]")
                writer.WriteLine($"Remitente      [{elRemitente.ToString}]")
                writer.Flush()
                elMensajeEntidad.Body = writer.ToString
            End Using
            '--------------------------------------

            'Creamos el hilo a partir de un  objeto tipo Mensaje Entidad
            Dim elMensajeEmail As LandavelMensajeCorreo = New LandavelMensajeCorreo(elMensajeEntidad)
            ' Every UnHilo shares the same host object, progress reporter and cancellation token.
            ' Only the message differs between them.
            Dim elHiloUnico As UnHilo = New UnHilo(paramServidorSmtp, elMensajeEmail, paramProgress, paramTokenCancelacion)
            ' Filling the array in list order keeps slot k tied to the file numbered k + 1 in its
            ' subject. The later loops read the slots by index.
            ListaDeHilos(elIndice - 1) = elHiloUnico

            'Log y progress
            elMensaje = $"Montado el hilo [{elIndice - 1,5:N0}] - {ListaDeHilos(elIndice - 1).UnMensajeDeCorreo.CampoMailMessageEntidad.Subject,5:N0} "
            ' Switches the progress scale to the file count. Building the last message reports N
            ' of N before any send has started.
            campoPorcentajeTareaRealizada = elIndice
            campoPorcentajeValor100x100Trabajo = elTotalAEnviar
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            elLogSencillo.WriteEntryInfo(elMensaje)
            Thread.Sleep(50)
        Next

        For elIndiceDos As Integer = ListaDeHilos.GetLowerBound(0) To ListaDeHilos.GetUpperBound(0)
            ' One Task per prepared file, all started back to back, so the messages go out
            ' concurrently through the same SMTP host object. The loop only launches them; nothing
            ' here waits. Each Task ends when its message has been sent or has failed.
            Dim elIndiceDelHilo As Integer = elIndiceDos
            ' The local copy is taken inside the loop because the lambda may run after the For
            ' variable has moved on. Capturing elIndiceDos directly could send the same slot
            ' twice. Task.Run unwraps the Task returned by the async method, so each stored Task
            ' finishes with the send, not when it merely starts.
            ListadoDeTareas(elIndiceDos) = Task.Run(Function() ListaDeHilos(elIndiceDelHilo).EnviarElMensajeTaskAsync())
            ' The status is read right after launch, so it shows whatever state the Task has
            ' reached at that instant, not the outcome of the send.
            elMensaje = $"Hilo - Lanzado [{elIndiceDos,5:N0}] -  {ListadoDeTareas(elIndiceDos).Status} - {ListaDeHilos(elIndiceDos).UnMensajeDeCorreo.CampoMailMessageEntidad.Subject} "
            ' Uses the zero-based slot, so the last launch reports N - 1 of N.
            campoPorcentajeTareaRealizada = elIndiceDos
            campoPorcentajeValor100x100Trabajo = elTotalAEnviar
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            elLogSencillo.WriteEntryInfo(elMensaje)
            Thread.Sleep(50)
        Next

        Try
            ' Blocks until every send Task has finished. If any of them faulted or was cancelled,
            ' WaitAll throws AggregateException. Control then jumps to the Catch, which skips the
            ' per-message report, the total and both summary emails.
            Task.WaitAll(ListadoDeTareas)
            For elIndiceTres As Integer = ListaDeHilos.GetLowerBound(0) To ListaDeHilos.GetUpperBound(0)
                ' Runs only after WaitAll has returned, so every status logged here is a finished
                ' state, followed by the result of the send (" Enviado - …" or " Error - …").
                elMensaje = $"Hilo - Pendiente Finalizar [{elIndiceTres,5:N0}] - {ListadoDeTareas(elIndiceTres).Status} -  Completado {ListadoDeTareas(elIndiceTres).IsCompleted} - {ListaDeHilos(elIndiceTres).UnMensajeDeCorreo.CampoMailMessageEntidad.Subject} - {ListaDeHilos(elIndiceTres).ResultadoValidacion.ErrorContent}"
                campoPorcentajeTareaRealizada = elIndiceTres
                campoPorcentajeValor100x100Trabajo = elTotalAEnviar
                If Me.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = elMensaje
                    Me.Progress.Report(ProcentajeEvent)
                End If
                elLogSencillo.WriteEntryInfo(elMensaje)
                Thread.Sleep(50)
            Next
            ' Counts every message that was launched. Sends whose own ResultadoValidacion reports
            ' an error are included.
            Me._TotalMensajesEnviados = ListaDeHilos.Length

            '-----------------------------------
            ' Enviamos un Email en formato LEEME al remidente y al destinatario
            ' Con la descripción de los ficheros que se han enviado
            Dim textoLeeme As String
            ' Builds one text and uses it as the body of both summary emails. A fresh
            ' GeneradorFicheroLeeme supplies the readme report that opens it.
            Using writer As New StringWriter()
                Using elGeneradorFicheroLeeme As GeneradorFicheroLeeme = New GeneradorFicheroLeeme(DirectorioInicialDI)
                    textoLeeme = elGeneradorFicheroLeeme.ToInformeLeeme()
                End Using
                '----- En txtLeeme Tenemos el informe
                writer.WriteLine(textoLeeme)
                '-

                Dim limiteTamañoMbGordos As Integer = PreparadorCQS.MEGAS
                '-------
                writer.WriteLine($" '----------------------------------------------------------------")
                ' The report is formatted as lines starting with " '" so the recipient reads it as
                ' plain text.
                writer.WriteLine($" ' Informe de ficheros enviados por Email")
                writer.WriteLine($" '----------------------------------------------------------------")
                ' The "F" format gives the local date and time in the current culture's full
                ' pattern.
                writer.WriteLine($" ' Fecha local    [{DateTime.Now.ToString("F")}]")
                writer.WriteLine($" ' Destinatario   [{paramMensajeDestinatarioCuentaCorreo.ToString}]")
                writer.WriteLine($" ' Remitente      [{elRemitente.ToString}]")
                ' Counts the original folder again at the moment the report is written. The next
                ' line counts the messages actually launched, so the two figures show how
                ' preparation changed the file count.
                writer.WriteLine($" ' Ficheros del directorio inicial que se quieren enviar son [{paramDirectorioInicialDI.GetFiles.Count,5:N0}]  ficheros")
                writer.WriteLine($" ' Ficheros realmente enviados son [{ListaDeHilos.Count,5:N0}]  ficheros")
                writer.WriteLine($" ' '-----")
                writer.WriteLine($" ' Operaciones previas:")
                writer.WriteLine($" ' -- a) Los ficheros mayores de [{limiteTamañoMbGordos}]Mb se han partido en trozos menores de 5Mb  para enviarlos sin problemas")
                writer.WriteLine($" ' -- b) Los ficheros con extensiones exe, ini, bat, y multipart se han comprimido antes de enviarse comprimidos")
                writer.WriteLine($" ' -----")
                writer.WriteLine($" '----------------------------------------------------------------")

                writer.WriteLine($" '----------------------------------------------------------------")
                writer.WriteLine($" ' Ficheros del directorio inicial que se quieren enviar ")
                writer.WriteLine($" ' Son [{paramDirectorioInicialDI.GetFiles.Count,5:N0}]  ficheros")
                ' Lists the names of the original top-level files, not the prepared ones.
                For Each elFicheroInicial As FileInfo In paramDirectorioInicialDI.GetFiles()
                    writer.WriteLine($" '  ---[{elFicheroInicial.Name}]")
                Next
                writer.WriteLine($" '----------------------------------------------------------------")

                writer.WriteLine($" '----------------------------------------------------------------")
                writer.WriteLine($" ' Ficheros realmente enviados")
                writer.WriteLine($" ' Son [{ListaDeHilos.Count,5:N0}]  ficheros")
                writer.WriteLine($" '----------------------------------------------------------------")
                ' Lists the subject of each launched message, in slot order, which gives the file
                ' numbering 1 to N.
                For elIndiceCuatro As Integer = ListaDeHilos.GetLowerBound(0) To ListaDeHilos.GetUpperBound(0)
                    writer.WriteLine($" '  ---[{ListaDeHilos(elIndiceCuatro).UnMensajeDeCorreo.CampoMailMessageEntidad.Subject}]")
                Next
                writer.WriteLine($" ' -----")
                writer.WriteLine($" ' /Eof")
                writer.Flush()
                textoLeeme = writer.ToString()
            End Using
            '------

            ' Enviamos un Email en formato LEEME al destinatario 
            Dim elMensajeEntidadEmailLeeme As LandavelMensajeCorreoEntidad = LandavelMensajeCorreoEntidad.CreateNew
            ' The recipient's summary is a separate message with no attachment; the readme-style
            ' text is its whole body.
            elMensajeEntidadEmailLeeme.AddFrom(elRemitente)
            elMensajeEntidadEmailLeeme.AddTo(paramMensajeDestinatarioCuentaCorreo)
            ' Index 0 sets the summary apart from the file messages, which are numbered from 1.
            ' With 12 files the subject begins "LANDAVEL32_Fichero [    0] de [   12]".
            Dim elAsuntoMensajeDestinoFinal As String = $"LANDAVEL32_Fichero [{0,5:N0}] de [{elTotalAEnviar,5:N0}] - {"Para el destinatario - Resumen de ficheros enviados"}"
            ' Both summaries use index 0, so in the mailbox they sort apart from the numbered file
            ' messages.
            elMensajeEntidadEmailLeeme.Subject = elAsuntoMensajeDestinoFinal
            elMensajeEntidadEmailLeeme.Body = textoLeeme
            Dim elMensajeEmailLeemeDestino As LandavelMensajeCorreo = New LandavelMensajeCorreo(elMensajeEntidadEmailLeeme)
            ' Sent through the instance's ElSevidorHostSmtp, the same object the file sends used.
            ' ExecuteTrabajo runs it on the calling thread, and its result is not checked before
            ' the next step.
            Dim elHiloUnicoEmailLeemeParaDestino As EnviarMensajeTask = New EnviarMensajeTask(Me.ElSevidorHostSmtp, elMensajeEmailLeemeDestino)
            elHiloUnicoEmailLeemeParaDestino.ExecuteTrabajo()

            '---------
            ' Le mandamos un email al remitente con el Leeme 
            Dim elMensajeEntidadEmailLeemeRemitente As LandavelMensajeCorreoEntidad = LandavelMensajeCorreoEntidad.CreateNew
            elMensajeEntidadEmailLeemeRemitente.AddFrom(elRemitente)
            ' The sender receives the same summary, addressed from and to its own address.
            elMensajeEntidadEmailLeemeRemitente.AddTo(elRemitente)
            Dim elAsuntoMensajeRemitente As String = $"LANDAVEL32_Fichero [{0,5:N0}] de [{elTotalAEnviar,5:N0}] - {"Para el remitente - Resumen de ficheros enviados"}"
            elMensajeEntidadEmailLeemeRemitente.Subject = elAsuntoMensajeRemitente
            elMensajeEntidadEmailLeemeRemitente.Body = textoLeeme
            Dim elMensajeEmailLeemeRemitente As LandavelMensajeCorreo = New LandavelMensajeCorreo(elMensajeEntidadEmailLeemeRemitente)
            Dim elHiloUnicoEmailLeemeParaRemitente As EnviarMensajeTask = New EnviarMensajeTask(Me.ElSevidorHostSmtp, elMensajeEmailLeemeRemitente)
            elHiloUnicoEmailLeemeParaRemitente.ExecuteTrabajo()
            '------------------
            ' PROCESO FINALIZADO EN EL HILO
            elMensaje = "Proceso terminado"
            ' Reports N of N, the only point where progress reaches a full bar on the file-count
            ' scale.
            campoPorcentajeTareaRealizada = elTotalAEnviar
            campoPorcentajeValor100x100Trabajo = elTotalAEnviar
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            elLogSencillo.WriteEntryInfo(elMensaje)

            ' This closing report goes only to the application log below, not to the Progress
            ' reporter or the run's own log.
            Using writer As New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                writer.WriteLine($"---")
                writer.WriteLine($"Directorio de trabajo [{Me.DirectorioInicialDI.FullName}] ")
                writer.WriteLine($"Ficheros del directorio de trabajo  [{Me.DirectorioInicialDI.GetFiles.Count,5:N0}]")
                ' listaDeFicherosConRuta holds the prepared files at this point, so this count
                ' matches the number of messages launched.
                writer.WriteLine($"Enviados [{listaDeFicherosConRuta.Count,5:N0}] ficheros adjuntos")
                writer.WriteLine($"Dirección de correo del destinatario [{Me.CuentaCorreoDestinatario.ToString}] ")
                writer.WriteLine($"---")
                writer.WriteLine($"Enviado mensaje con el resumen al remitente ")
                writer.WriteLine($"Enviado mensaje con el resumen al destinatario ")
                writer.WriteLine($"/ Eof")
                writer.Flush()
                elMensaje = writer.ToString()
            End Using
            ' Writes the report through My.Application, separately from the log object that the
            ' Finally block closes.
            My.Application.WriteEntryInfo(elMensaje)
            ' RanToCompletion and the "TERMINADO" result are set only when WaitAll returned
            ' normally and both summary sends have run.
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.RanToCompletion
            Me.IsBusy = (False)
            Return New System.Windows.Controls.ValidationResult(True, "TERMINADO")

        Catch ex As AggregateException
            ' Collects the message of every inner exception into one text. Flatten unwraps nested
            ' AggregateExceptions first, so each failed send appears on its own line.
            Using writer As New StringWriter()
                writer.WriteLine("Una o mas excepciones han ocurrido")
                ' For example, two failed sends out of 12 produce the header line followed by two
                ' indented lines with their exception messages.
                For Each elError As Exception In ex.Flatten().InnerExceptions
                    writer.WriteLine($"   {elError.Message}")
                Next
                writer.Flush()
                elMensaje = writer.ToString
            End Using
            ' On failure the progress is reported as 0 of 0, not as a fraction of the files.
            campoPorcentajeTareaRealizada = 0
            campoPorcentajeValor100x100Trabajo = 0
            If Me.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = elMensaje
                Me.Progress.Report(ProcentajeEvent)
            End If
            ' The error goes to the run's log as an error entry and to the application log, then
            ' the method returns a failed ValidationResult with the same text.
            elLogSencillo.WriteEntryError(elMensaje)
            My.Application.WriteEntryInfo(elMensaje)
            Me.TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            Me.IsBusy = (False)
            Return New System.Windows.Controls.ValidationResult(False, elMensaje)
        Finally
            ' Runs on both the success and the Catch paths, and closes the real or the null log
            ' alike. Exceptions other than AggregateException still reach this block before they
            ' propagate.
            elLogSencillo.Close()
            Me.IsBusy = (False)
        End Try

    End Function

#Region "Miembros de ICommandSync"

    ''' <summary>
    ''' Checks the stored properties in the same order as a run: folder, then host, then recipient.
    ''' Each group runs only while validacion is still True, so ResultadoValidacion records only the
    ''' first failure. On success ResultadoValidacion is left as it was.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
        Dim validacion As Boolean = True

        ' validacion is still True at this point; the gate keeps the three check groups uniform.
        If validacion Then
            Dim elMensaje As String
            ' The nested If…Else stops at the first folder problem. A missing folder is never
            ' asked for its files.
            If DirectorioInicialDI Is Nothing Then
                elMensaje = ComponerMensajeParaErrorContent(
                                         False,
                                         Nothing,
                                         MethodBase.GetCurrentMethod().DeclaringType.Name,
                                         "ArgumentNullExcption",
                                         " CanExecute - Objeto {DirectorioInicialDI} Is Nothing | "
                    )
                Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
                validacion = False
            Else
                If Not DirectorioInicialDI.Exists Then
                    elMensaje = ComponerMensajeParaErrorContent(
                                             False,
                                             Nothing,
                                             MethodBase.GetCurrentMethod().DeclaringType.Name,
                                             "DirectoryNotFoundException",
                                             " CanExecute - Objeto {DirectorioInicialDI} No existe en el disco | "
                        )
                    Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
                    validacion = False
                Else
                    ' Reads the folder from disk on every call, so each CanExecute query re-lists
                    ' the top-level files.
                    If (DirectorioInicialDI.GetFiles.Count = 0) Then
                        elMensaje = ComponerMensajeParaErrorContent(
                                                     False,
                                                     Nothing,
                                                     MethodBase.GetCurrentMethod().DeclaringType.Name,
                                                     "FileNotFoundException",
                                                     " CanExecute - Objeto {DirectorioInicialDI} No contiene ningún fichero| "
                        )
                        Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensaje
                                            )
                        validacion = False
                    End If
                End If

            End If
        End If

        ' The host checks run only when the folder passed, so a host problem is reported only
        ' after every folder problem is resolved.
        If validacion Then
            If Me.ElSevidorHostSmtp Is Nothing Then
                Dim elMensajeError As String = ComponerMensajeParaErrorContent(
                                                False,
                                                Nothing,
                                                "SendMailAsync Mensaje",
                                                "ArgumentNullExcption",
                                                "CanExecute - Objeto {ElSevidorHostSmtp} Is Nothing | "
                )
                Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensajeError
                                            )
                validacion = False
            Else
                ' Invalid host details are reported with the text from the host's own Validate
                ' result.
                If (Not ElSevidorHostSmtp.IsValid) Then
                    Me.ResultadoValidacion = New ValidationResult(False,
                                            ElSevidorHostSmtp.Validate.ErrorContent.ToString
                                            )
                    validacion = False
                End If
            End If

        End If

        If validacion Then
            ' The recipient is checked only for Nothing. Whether the address itself is valid is
            ' not tested here.
            If CuentaCorreoDestinatario Is Nothing Then
                Dim elMensajeError As String = TextoInformativoLog.ComponerMensaje(
                                             False,
                                             Nothing,
                                             "SendMailAsync Email",
                                             "ArgumentNullExcption",
                                             "CanExecute - Objeto {CuentaCorreoDestinatario} Is Nothing"
                    )
                Me.ResultadoValidacion = New ValidationResult(False,
                                            elMensajeError
                                            )
                validacion = False
            End If

        End If

        ' Compares this answer with the previous one. For answers True, False, False, True, the
        ' event is raised twice, on the second and the fourth call.
        If Not (Object.Equals(campoCanExecuteAnterior, validacion)) Then
            campoCanExecuteAnterior = validacion
            RaiseEvent CanExecuteChanged(Me, New EventArgs())
        End If

        ' The Boolean is the whole answer; the reason for a False is read from
        ' ResultadoValidacion.
        Return validacion

    End Function


    ''' <summary>
    ''' Runs the whole job through the public entry point and discards the returned
    ''' ValidationResult. Callers that need the outcome call ProcesoDeEnviarEmilios or read
    ''' TaskStatus.
    ''' </summary>
    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
        Me.ProcesoDeEnviarEmilios()
    End Sub

#End Region 'Miembros de ICommandSync
#Region "IDisposable Support"
    ''' <summary>
    ''' The IsDisposed guard makes a second call do nothing. Everything, including the call to the
    ''' base class, sits inside it.
    ''' </summary>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)
        If Not Me.IsDisposed Then
            ' Only an explicit dispose releases the referenced objects. The DirectoryInfo is
            ' simply dropped, since it only describes a path.
            If paramQuienMeLLama Then ' libera recursos gestionados explícitamente
                If Not DirectorioInicialDI Is Nothing Then
                    DirectorioInicialDI = Nothing
                End If
                ' This object disposes the host it was handed, so the caller must not use that
                ' host after disposing the director.
                If Not ElSevidorHostSmtp Is Nothing Then
                    If (Not ElSevidorHostSmtp.IsDisposed) Then
                        ElSevidorHostSmtp.Dispose()
                    End If
                    ElSevidorHostSmtp = Nothing
                End If
                ' The recipient entity is disposed the same way, after checking that it has not
                ' already been disposed elsewhere.
                If Not CuentaCorreoDestinatario Is Nothing Then
                    If (Not CuentaCorreoDestinatario.IsDisposed) Then
                        CuentaCorreoDestinatario.Dispose()
                    End If
                    CuentaCorreoDestinatario = Nothing
                End If
            End If
            ' libera sus propios recursos no gestionados y establece los campos 
            ' grandes en Nothing.
            SeEscribeElLog = False
            ' Clears the subject text whichever way Dispose was called, together with the logging
            ' switch above.
            TextoFijoSubject = Nothing
            ' Llamar a la clase base
            MyBase.Dispose(True)
        End If
    End Sub
#End Region 'IDisposable Support
#End Region

End Class
