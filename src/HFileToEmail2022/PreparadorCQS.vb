' Prepares a set of files for sending by email in two steps over a ParaEnviar subfolder of the
' first input file's folder. Step one copies each input of at most 8 MB into that folder, turning
' dots and commas in its base name into underscores, and gives larger ones to PartirArchivosCQS
' with ParaEnviar as the target. Step two takes everything then in ParaEnviar and, for EXE, EPUB,
' BAT, MULTIPART and INI files, zips the file, prefixes the container name with PREFIJO and
' deletes the original. Callers set inputs through the public constructor, may check CanExecute,
' then call ExecuteTrabajo; the outcome is left in ResultadoValidacion, TaskStatus and IsBusy.
Imports Dll_Wpf_ParteArchivos2022
Imports Dll_Wpf_UC_Libreria_2020.Util.Directorios
Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports Dll_Wpf_UC_Libreria_2020.Util.IO.Varios
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_Zip_2021.Zip
Imports System.IO
Imports System.Threading
Imports System.Windows.Controls

''' <summary>
''' MyBase.Progress, MyBase.TokenCancelacion and ComponerMensajeParaErrorContent come from
''' VariablesTaskBase; ICommandSencilla supplies the CanExecute and ExecuteTrabajo pair.
''' </summary>
Public Class PreparadorCQS
    Inherits Dll_Wpf_UC_Libreria_2020.Util.Task.VariablesTaskBase
    Implements ICommandSencilla

#Region "Declaraciones Clase"
    ' Constantes
    Friend Const PREFIJO As String = "LANDAVEL32_"
    ''' <summary>
    ''' Size threshold in MB; a file is split only when strictly larger than LIMITE_MEGAS.
    ''' </summary>
    Friend Const MEGAS As Integer = 8
    ''' <summary>
    ''' 8 * 1,048,576 = 8,388,608 bytes; a file of exactly that length is copied whole, one byte
    ''' more and it is split.
    ''' </summary>
    Const LIMITE_MEGAS = MEGAS * (1024 * 1024) ' MEGAS * (KB * MB)
    ''' <summary>
    ''' Name of the output subfolder that the DirectorioInicialDI setter creates under the initial
    ''' folder.
    ''' </summary>
    Friend Const DIRECTORIO_PARA_ENVIAR As String = "ParaEnviar"

    ' Para escribir el log del proceso
    Const ESCRIBO_EL_INFORME_LOG As Boolean = True
    ''' <summary>
    ''' Field initializers run inside the constructor, so the reflected declaring type is this class
    ''' and the log name becomes InformeLogPreparadorCQS.
    ''' </summary>
    ReadOnly NOMBRE_FICHERO_LOG As String = $"InformeLog{System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name}"
    ''' <summary>
    ''' Set at the start of HacerElTrabajo to a real log or a null-object log, so later writes need
    ''' no checks; closed in the Finally block.
    ''' </summary>
    Dim LogProceso As ILogSencillo2020
    ''' <summary>
    ''' This property, not the flag passed to HacerElTrabajo, decides whether the real log is
    ''' opened; the passed flag goes on to PartirArchivosCQS.
    ''' </summary>
    Public Property SeEscribeElLog() As Boolean = True


    ' Parametros de ejecución del trabajo
    Private campoDirectorioInicialDI As DirectoryInfo = Nothing
    ''' <summary>
    ''' Setting a folder also rebuilds DirectorioParaEnviarDI and creates that subfolder on disk;
    ''' setting Nothing clears only this value and leaves DirectorioParaEnviarDI as it was.
    ''' </summary>
    Protected Friend Property DirectorioInicialDI() As DirectoryInfo
        Get
            Return campoDirectorioInicialDI
        End Get
        Set(ByVal value As DirectoryInfo)
            If value Is Nothing Then
                campoDirectorioInicialDI = Nothing
            Else
                ' The path gets a trailing separator so both the stored folder and the ParaEnviar
                ' path are built from the same form.
                Dim RutaTrabajo As String = UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(value.FullName)
                ' Compared upper-cased, so assigning the same folder in different letter case
                ' returns early without rebuilding or re-creating ParaEnviar.
                If campoDirectorioInicialDI IsNot Nothing AndAlso String.Equals(RutaTrabajo.ToUpper, campoDirectorioInicialDI.FullName.ToUpper) Then
                    Exit Property
                Else
                    campoDirectorioInicialDI = New DirectoryInfo(RutaTrabajo)
                End If

                ' The ParaEnviar path is derived from the new initial folder and created right
                ' away if absent, so it exists before any work starts.
                Dim rutaParaEnviar As String = UtilDirectorios.RutaCombine(DirectorioInicialDI, DIRECTORIO_PARA_ENVIAR)
                rutaParaEnviar = UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(rutaParaEnviar)
                _DirectorioParaEnviarDI = New DirectoryInfo(rutaParaEnviar)
                If Not _DirectorioParaEnviarDI.Exists Then
                    _DirectorioParaEnviarDI.Create()
                End If

            End If
        End Set
    End Property


    ''' <summary>
    ''' Assigned only by the DirectorioInicialDI setter and cleared by the protected constructor and
    ''' Dispose.
    ''' </summary>
    Private _DirectorioParaEnviarDI As DirectoryInfo
    Protected Friend ReadOnly Property DirectorioParaEnviarDI() As DirectoryInfo
        Get
            Return _DirectorioParaEnviarDI
        End Get
    End Property


    ''' <summary>
    ''' The files step one processes; the protected constructor replaces the list from this
    ''' declaration with Nothing.
    ''' </summary>
    Public Property ListaInicialFicheros As New List(Of FileInfo)

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Constructor Protegido
    ''' No permite crear objetos vacios
    ''' </summary>
    Protected Sub New()

        ' Every input is set to Nothing, so an instance from CreateNew fails CanExecute while
        ' DirectorioInicialDI stays Nothing; that property goes through its setter's Nothing
        ' branch.
        ListaInicialFicheros = Nothing
        DirectorioInicialDI = Nothing
        _DirectorioParaEnviarDI = Nothing
        SeEscribeElLog = False
        MyBase.Progress = Nothing
        MyBase.TokenCancelacion = Nothing

    End Sub
    ''' <summary>
    ''' Returns an instance with no inputs; ExecuteTrabajo does not call CanExecute itself.
    ''' </summary>
    Public Shared Function CreateNew() As PreparadorCQS
        Return New PreparadorCQS
    End Function
    ''' <summary>
    ''' Constructor con parametros
    ''' permite que se establezcan los parametros de entrada del proceso
    ''' </summary>
    Public Sub New(ByVal paramListaInicialFicheros As List(Of FileInfo),
                   Optional ByVal paramSeEscribeLog As Boolean = False,
                   Optional ByVal paramProgress As IProgress(Of Dll_Wpf_UC_Libreria_2020.Util.Numeros.PorcentajeRealizadoEventArgs) = Nothing,
                   Optional ByVal paramTokenCancelacion As CancellationToken = Nothing)
        MyClass.New()
        ListaInicialFicheros = paramListaInicialFicheros
        ' The list must hold at least one file, or Item(0) throws ArgumentOutOfRangeException; the
        ' first file's folder becomes DirectorioInicialDI, which creates ParaEnviar under it,
        ' while files in other folders are still read through their own full paths.
        DirectorioInicialDI = paramListaInicialFicheros.Item(0).Directory

        SeEscribeElLog = paramSeEscribeLog
        MyBase.Progress = paramProgress
        ' A default token (Nothing) counts as no cancellation in the checks inside HacerElTrabajo.
        MyBase.TokenCancelacion = paramTokenCancelacion

    End Sub
#End Region
#Region "Hacer el trabajo"
    ''' <summary>
    ''' Realiza el trabajo de preparar los ficheros que se van a enviar
    ''' </summary>

    Private Function HacerElTrabajo(ByVal paramListaInicialFicheros As List(Of FileInfo),
                                    ByVal paramDirectorioInicialDI As DirectoryInfo,
                                    ByVal paramDirectorioParaEnviarDI As DirectoryInfo,
                                    Optional ByVal paramSeEscribeLog As Boolean = False,
                                    Optional ByVal paramProgress As IProgress(Of Dll_Wpf_UC_Libreria_2020.Util.Numeros.PorcentajeRealizadoEventArgs) = Nothing,
                                    Optional ByVal paramTokenCancelacion As CancellationToken = Nothing) As ValidationResult

        ' Status steps through Created, WaitingForActivation and Running back to back; IsBusy
        ' stays True until a cancellation or the Finally block clears it.
        Me.TaskStatus = TaskStatus.Created
        Me.IsBusy = True

        Me.TaskStatus = TaskStatus.WaitingForActivation
        Me.IsBusy = True

        Me.TaskStatus = TaskStatus.Running
        Me.IsBusy = True

        Dim salidaCadena As String
        Dim ResultadoCorrectoOk As Boolean
        Dim ResultadoTexto As String

        Dim DeboComprimir As Boolean

        Dim mensajeProgress As String
        Dim miStringWriter As New IO.StringWriter

        'Info del proceso
        Using Writer As New IO.StringWriter
            ' The description is built once and goes to both the log and the text writer; its size
            ' figures follow MEGAS.
            Writer.WriteLine("--------------------------------------------------------")
            Writer.WriteLine("Proceso [{0}]", System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name)
            Writer.WriteLine("--------------------------------------------------------")
            Writer.WriteLine(" Este proceso copia los ficheros que se van a enviar por correo electrónico ")
            Writer.WriteLine(" La carpeta original es la que inicialmente contiene los ficheros a enviar")
            Writer.WriteLine(" Carpeta original  [{0}] ", paramDirectorioInicialDI)
            Writer.WriteLine(" La carpeta de salida, contiene los ficheros que realmente se envían")
            Writer.WriteLine(" Carpeta de salida [{0}] ", paramDirectorioParaEnviarDI)
            Writer.WriteLine("--------------------------------------------------------")
            Writer.WriteLine(" El proceso que se sigue para tratar los ficheros y copiarlos en la carpeta de salida es el siguiente:")
            Writer.WriteLine("--------")
            Writer.WriteLine("--------------------------------------------------------")
            Writer.WriteLine(" Proceso")
            Writer.WriteLine(" Por cada fichero de la carpeta original")
            Writer.WriteLine("      Pregunto  ¿Es mayor de {0} Mb?", MEGAS)
            Writer.WriteLine("      SI es mayor de {0} MB", MEGAS)
            Writer.WriteLine("         Partir en trozos")
            Writer.WriteLine("         los trozos se dejan en la carpeta enviar")
            Writer.WriteLine("      NO, NO es mayor de {0}MB", MEGAS)
            Writer.WriteLine("            el original se copia en la carpeta enviar")
            Writer.WriteLine("      /Eof Es mayor de {0} Mb", MEGAS)
            Writer.WriteLine(" /Eof Bucle")
            Writer.WriteLine("")
            Writer.WriteLine(" Por cada fichero de la carpeta enviar")
            Writer.WriteLine("         Pregunto ¿Hay que comprimir")
            Writer.WriteLine("         SI, hay que comprimir")
            Writer.WriteLine("            Comprimir el fichero")
            Writer.WriteLine("            el comprimido  se deja en la carpeta enviar")
            Writer.WriteLine("            el original se borra (ejemplo, comprimo [aaa.ini]  en [aaa.zip], y borro [aaa.ini])")
            Writer.WriteLine("         NO NO hay que comprimir")
            Writer.WriteLine("            no se hace nada")
            Writer.WriteLine("         /Eof hay que comprimir")
            Writer.WriteLine(" /Eof Bucle")
            Writer.WriteLine("--------------------------------------------------------")
            Writer.WriteLine("--------")
            Writer.Flush()
            salidaCadena = Writer.ToString()

        End Using

        ' When logging is off, LogSencillo2020Null stands in so every later WriteEntry call runs
        ' unchanged; the client label reads Proceso [PreparadorCQS].
        If SeEscribeElLog Then
            LogProceso = New LogSencillo2020(NOMBRE_FICHERO_LOG)
            LogProceso.ZClienteQueEjecutaEsteLog = $"Proceso [{System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name}]"
        Else
            LogProceso = New LogSencillo2020Null
        End If


        'Escribo en el fichero LOG
        LogProceso.WriteEntry(salidaCadena)

        'Añado al StringWriter
        miStringWriter.Write(salidaCadena)

        'Progres Uno es a 0%
        campoPorcentajeTareaRealizada = 0
        ' Progress total is two units per input file, one for each step; e.g. 5 files give 10
        ' units. Step two sets it again from the files it finds in ParaEnviar.
        campoPorcentajeValor100x100Trabajo = paramListaInicialFicheros.Count * 2

        ' Any exception in either step lands in the Catch, which turns it into a failed
        ' ValidationResult instead of rethrowing; files already copied, split or zipped stay in
        ' ParaEnviar.
        Try

            ResultadoCorrectoOk = True
            ' Starts a fresh writer, so the returned text holds only the per-file lines and the
            ' process description above reaches the log alone.
            miStringWriter = New IO.StringWriter

            ' Step one: each input is either split by PartirArchivosCQS or copied, so ParaEnviar
            ' ends up with a copy or the parts of every input.
            For Each UnFichero As FileInfo In paramListaInicialFicheros

                'Compruebo si se ha pedido cancelar
                If Not MyBase.TokenCancelacion = Nothing Then
                    ' Checked before each file, so a request stops at the next file boundary,
                    ' returns a Canceled result and leaves processed files in ParaEnviar; the
                    ' Finally block still closes the writer and the log.
                    If MyBase.TokenCancelacion.IsCancellationRequested Then
                        Me.TaskStatus = TaskStatus.Canceled
                        Me.IsBusy = False
                        ResultadoValidacion = New ValidationResult(False, "Tarea cancelada por el usuario")
                        Return ResultadoValidacion
                    End If
                End If

                mensajeProgress = MyBase.ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Paso Uno - Tratando el fichero [{UnFichero.Name}]")
                ' The file is counted before its work is done, so with 5 inputs the first report
                ' reads 1 of 10.
                campoPorcentajeTareaRealizada += 1
                If MyBase.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = mensajeProgress
                    MyBase.Progress.Report(ProcentajeEvent)
                End If

                ' Escribo en el fichero de LOG
                LogProceso.WriteEntryInfo(mensajeProgress)

                ' Añado al StringWriter
                miStringWriter.WriteLine("Tratando el fichero [{0}]", UnFichero.Name)

                ' Each Sleep adds 25 ms; step one sleeps twice per file, so 5 files add about 250
                ' ms.
                System.Threading.Thread.Sleep(25)

                ' Comprobamos si es más grande que el limite
                If UnFichero.Length > LIMITE_MEGAS Then
                    ' Es más grande y estoy obligado a partirlo
                    miStringWriter.WriteLine(" -- Se parte en trozos ")

                    ' PartirArchivosCQS gets ParaEnviar, the source file and the byte limit along
                    ' with this run's log flag, progress and token; its part list is read only
                    ' after ExecuteTrabajo returns.
                    Using PartirArchivo = New PartirArchivosCQS(paramDirectorioParaEnviarDI, UnFichero, LIMITE_MEGAS, paramSeEscribeLog,
                                                                     False, paramProgress, paramTokenCancelacion)
                        PartirArchivo.ExecuteTrabajo()

                        ' Splitting does not advance the counter, so the part count is reported
                        ' with the same progress value as the start of this file.
                        mensajeProgress = MyBase.ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Paso Uno - El fichero [{UnFichero.Name}], se ha partido en [{PartirArchivo.ListaFicherosMultipart.Count}] partes")
                        If MyBase.Progress IsNot Nothing Then
                            ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                            ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                            ProcentajeEvent.Identificador = mensajeProgress
                            MyBase.Progress.Report(ProcentajeEvent)
                        End If

                        'Escribo en el fichero de LOG
                        LogProceso.WriteEntryInfo(mensajeProgress)

                        ' Part names go to the log and to the result text in two separate loops
                        ' over the same list.
                        For Each ficheroMultipart As FileInfo In PartirArchivo.ListaFicherosMultipart
                            LogProceso.WriteEntry(" ---- [{0}]", ficheroMultipart.Name)
                        Next

                        For Each ficheroMultipart As FileInfo In PartirArchivo.ListaFicherosMultipart
                            miStringWriter.WriteLine(" ---- [{0}]", ficheroMultipart.Name)
                        Next

                        System.Threading.Thread.Sleep(25)

                    End Using
                Else
                    ' No es más grande que el limite tengo que copiarlo a la carpeta para enviar directamente
                    Dim directorioSalida As String = paramDirectorioParaEnviarDI.FullName

                    ' Dots and commas in the base name become underscores and the extension is
                    ' kept, e.g. informe.v2,final.ini is copied as informe_v2_final.ini; two
                    ' inputs differing only in those characters map to the same output name.
                    Dim nombreSalidaSinPuntos As String = System.IO.Path.GetFileNameWithoutExtension(UnFichero.FullName)
                    nombreSalidaSinPuntos = nombreSalidaSinPuntos.Replace(".", "_")
                    nombreSalidaSinPuntos = nombreSalidaSinPuntos.Replace(",", "_")


                    Dim extensionDelFichero As String = System.IO.Path.GetExtension(UnFichero.FullName)
                    Dim nombreDelFicheroSalida As String = $"{nombreSalidaSinPuntos}{extensionDelFichero}"

                    Dim rutaConFicheroDeSalida = System.IO.Path.Combine(directorioSalida, nombreDelFicheroSalida)

                    Dim UnFicheroDestino As New FileInfo(rutaConFicheroDeSalida)

                    ' Overwrite is on, so a same-named file already in ParaEnviar, from an earlier
                    ' run or an earlier input, is replaced.
                    System.IO.File.Copy(UnFichero.FullName, UnFicheroDestino.FullName, True)

                    mensajeProgress = MyBase.ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Paso Uno - El fichero [{UnFichero.Name}], se ha copiado en la carpeta de salida Ok")
                    If MyBase.Progress IsNot Nothing Then
                        ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                        ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                        ProcentajeEvent.Identificador = mensajeProgress
                        MyBase.Progress.Report(ProcentajeEvent)
                    End If

                    'Escribo en el fichero de LOG
                    LogProceso.WriteEntryInfo(mensajeProgress)

                    miStringWriter.WriteLine("-- Se copia en la carpeta para enviar ")

                    System.Threading.Thread.Sleep(25)
                End If

            Next

            ' Reencarga los ficheros a enviar
            Dim ficherosAEnviar As New List(Of FileInfo)

            ' Step two covers everything in ParaEnviar now, including split parts and files left
            ' there before this run; e.g. 3 inputs, one split into 4 parts, leave 6 files in an
            ' empty folder, so after step one's count of 3 the total becomes 9.
            For Each ficheroDeParaEnviar As FileInfo In paramDirectorioParaEnviarDI.EnumerateFiles
                ficherosAEnviar.Add(ficheroDeParaEnviar)
            Next

            'Segundo PASo
            ' Step two goes on from step one's count, over the files in ParaEnviar, so the total is
            ' set again from them; split parts can make them more than the input files.
            campoPorcentajeValor100x100Trabajo = campoPorcentajeTareaRealizada + ficherosAEnviar.Count
            ' Comprimir la información de los directorios que estan para comprimir
            For Each ficheroOrigen As FileInfo In ficherosAEnviar
                'Compruebo si se ha pedido cancelar
                If Not MyBase.TokenCancelacion = Nothing Then
                    If MyBase.TokenCancelacion.IsCancellationRequested Then
                        Me.TaskStatus = TaskStatus.Canceled
                        Me.IsBusy = False
                        ResultadoValidacion = New ValidationResult(False, "Tarea cancelada por el usuario")
                        Return ResultadoValidacion
                    End If
                End If

                mensajeProgress = MyBase.ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Paso Dos - Comprobando si se comprime el fichero [{ficheroOrigen.Name}]")
                ' The counter continues from step one, e.g. from 4 to 9 in that example, ending
                ' equal to the total so the last report reads 100%.
                campoPorcentajeTareaRealizada += 1
                If MyBase.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = mensajeProgress
                    MyBase.Progress.Report(ProcentajeEvent)
                End If

                ' Escribo en el fichero de LOG
                LogProceso.WriteEntryInfo(mensajeProgress)

                ' Añado al StringWriter
                miStringWriter.WriteLine("Comprobando si se comprime el fichero [{0}]", ficheroOrigen.Name)
                System.Threading.Thread.Sleep(25)

                'Para poder ENVIAR con GMAIL los ficheros que se marcan como virus se comprimen:
                '.EXE, .epub, .bat, .multipart y tambien .INI
                DeboComprimir = False
                ' The extension is trimmed, given a leading dot if missing and upper-cased, so
                ' setup.Exe and setup.EXE both match; a file with no extension becomes a lone dot
                ' and, like every unlisted type, stays in ParaEnviar untouched.
                Dim extension As String = ficheroOrigen.Extension
                extension = Trim(extension)
                If Not extension.StartsWith(".") Then extension = $".{extension}"
                extension = extension.ToUpper
                If (
                    String.Equals(extension.ToUpper, ".EXE".ToUpper) OrElse
                    String.Equals(extension.ToUpper, ".epub".ToUpper) OrElse
                    String.Equals(extension.ToUpper, ".BAT".ToUpper) OrElse
                    String.Equals(extension.ToUpper, ".multipart".ToUpper)
                    ) OrElse String.Equals(extension.ToUpper, ".INI".ToUpper) Then
                    DeboComprimir = True
                End If


                If (DeboComprimir) Then
                    mensajeProgress = MyBase.ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Paso Dos - COMPRIMIENDO el fichero [{ficheroOrigen.Name}]")
                    ' This report reuses the total from the previous report and only refreshes the
                    ' counter and message.
                    If MyBase.Progress IsNot Nothing Then
                        ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                        ProcentajeEvent.Identificador = mensajeProgress
                        MyBase.Progress.Report(ProcentajeEvent)
                    End If

                    'Escribo en el fichero de LOG
                    LogProceso.WriteEntryInfo(mensajeProgress)

                    miStringWriter.WriteLine("COMPRIMIENDO el fichero [{0}]", ficheroOrigen.Name)
                    System.Threading.Thread.Sleep(25)

                    ' The zip container's name and folder come from
                    ' NombreFicheroDelContenedorZipFI. With PREFIJO added, a container named
                    ' setup.zip becomes LANDAVEL32_setup.zip.
                    Using Zip As New SaveFileToZip(ficheroOrigen)
                        Zip.ExecuteTrabajo()

                        'Cambio el nombre del zip
                        'Añado un Prefijo para identificar los ficheros ZIP que son los que se envían
                        Dim NombreDelZipConPREFIJO As String = Zip.NombreFicheroDelContenedorZipFI.Name
                        NombreDelZipConPREFIJO = $"{PREFIJO}{NombreDelZipConPREFIJO}"

                        Dim RutaDelZip As String = Zip.NombreFicheroDelContenedorZipFI.DirectoryName
                        RutaDelZip = UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(RutaDelZip)

                        ' The new path is the container's own folder with a trailing separator
                        ' plus the prefixed name, so only the name changes.
                        Dim ficheroOrigenCambioNombre As New FileInfo($"{RutaDelZip}{NombreDelZipConPREFIJO}")

                        'Paso el contenedor zip a su nuevo nombre (le anado el PREFIJO al principio)
                        'No deberia tener problemas procediendo asi porque no existen ficheros de otro tipo en este directorio
                        Using renameZip As New FileRenameCqs2021(Zip.NombreFicheroDelContenedorZipFI, ficheroOrigenCambioNombre)
                            ' The rename happens inside the zip's Using block, before that object
                            ' is disposed; the source is deleted only after both blocks end.
                            renameZip.ExecuteTrabajo()
                        End Using
                    End Using

                    ' Borro el fichero Original
                    Using Delete As New FileDeleteCqs(ficheroOrigen)
                        ' After this, only the prefixed container stands for this file in
                        ' ParaEnviar; if the delete throws, the Catch runs with the container
                        ' already renamed.
                        Delete.ExecuteTrabajo()
                    End Using

                End If

            Next
            ' Y el resultado final que sale en la pantalla

            miStringWriter.Flush()
            ' ResultadoCorrectoOk is set True at the start of the Try and only the Catch sets it
            ' False, so a run reaching this point always reports success.
            ResultadoTexto = miStringWriter.ToString()

            ResultadoValidacion = New ValidationResult(ResultadoCorrectoOk, ResultadoTexto)
            Me.TaskStatus = TaskStatus.RanToCompletion
        Catch ex As Exception
            ' The error text is appended after the lines already written, so the result shows how
            ' far the run got before failing.
            miStringWriter.WriteLine("ERROR")
            miStringWriter.WriteLine(ex.Message)
            ResultadoCorrectoOk = False
            miStringWriter.Flush()
            ResultadoTexto = miStringWriter.ToString()
            ResultadoValidacion = New System.Windows.Controls.ValidationResult(ResultadoCorrectoOk, ResultadoTexto)
            Me.TaskStatus = TaskStatus.Faulted
            Me.IsBusy = False

        Finally

            ' Runs after success, failure and both cancellation returns: the writer and log are
            ' closed and IsBusy cleared, while TaskStatus keeps what the path set.
            If miStringWriter IsNot Nothing Then
                miStringWriter.Flush()
                miStringWriter.Close()
            End If

            If LogProceso IsNot Nothing Then
                LogProceso.Close()
            End If

            Me.IsBusy = False
        End Try

        Return ResultadoValidacion

    End Function

#End Region

#Region "Implementacion de ICommandSencilla"
    'Nota: Si quiero que aparezca solo cuando lo utilizo me tengo que suscribir al TaskService.CanExecuteChanged 
    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

    ''' <summary>
    ''' Starts True, so the event fires the first time CanExecute returns False and afterwards only
    ''' when the answer flips.
    ''' </summary>
    Private campoCanExecuteAnterior As Boolean = True
    ''' <summary>
    ''' Checks in order that DirectorioInicialDI is set, exists on disk and directly holds at least
    ''' one file; the first failure writes its message into ResultadoValidacion, and
    ''' ListaInicialFicheros itself is not checked.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute

        Dim ResultadoBooleano As Boolean

        ResultadoBooleano = True
        If ResultadoBooleano Then
            Dim ResultadoTexto As String
            If DirectorioInicialDI Is Nothing Then
                ResultadoTexto = MyBase.ComponerMensajeParaErrorContent(False,
            Nothing,
            System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
            "ArgumentNullExcption",
            " CanExecute - Objeto {DirectorioInicialDI} Is Nothing | ")
                ResultadoValidacion = New ValidationResult(False, ResultadoTexto)
                ResultadoBooleano = False

            Else
                If Not DirectorioInicialDI.Exists Then
                    ' Compruebo si el directorio existe
                    ResultadoTexto = MyBase.ComponerMensajeParaErrorContent(False,
            Nothing,
            System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
            NameOf(DirectoryNotFoundException),
            " CanExecute - Objeto {DirectorioInicialDI} No existe en el disco | ")
                    ResultadoValidacion = New ValidationResult(False, ResultadoTexto)
                    ResultadoBooleano = False

                Else
                    ' GetFiles lists only top-level files, so a folder whose files all sit in
                    ' subfolders fails this check.
                    If DirectorioInicialDI.GetFiles.Count = 0 Then
                        ResultadoTexto = MyBase.ComponerMensajeParaErrorContent(False,
                    Nothing,
                    System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                    NameOf(FileNotFoundException),
                    " CanExecute - Objeto {DirectorioInicialDI} No contiene ningún fichero| ")
                        ResultadoValidacion = New ValidationResult(False, ResultadoTexto)
                        ResultadoBooleano = False

                    End If
                End If
            End If
        End If

        ' Comprobar si EL proceso se puede ejecutar
        If Not Object.Equals(campoCanExecuteAnterior, ResultadoBooleano) Then
            campoCanExecuteAnterior = ResultadoBooleano
            RaiseEvent CanExecuteChanged(Me, New EventArgs())
        End If

        Return ResultadoBooleano

    End Function

    ''' <summary>
    ''' Runs the whole job from the stored properties; the returned ValidationResult is dropped, so
    ''' callers read ResultadoValidacion, TaskStatus and IsBusy afterward.
    ''' </summary>
    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo

        HacerElTrabajo(ListaInicialFicheros,
                       DirectorioInicialDI,
                       DirectorioParaEnviarDI,
                       SeEscribeElLog,
                       Progress,
                       TokenCancelacion)

    End Sub

#End Region

#Region "IDisposable Patron"
    ''' <summary>
    ''' MyBase.IsDisposed guards against a second run; both folder references are cleared, the
    ''' caller's file list is left alone, and DirectorioInicialDI goes through its setter's Nothing
    ''' branch, which touches nothing on disk, before the base class finishes.
    ''' </summary>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)
        If Not MyBase.IsDisposed Then
            If paramQuienMeLLama Then
                ' Libero recursos administrados
                '
                ' A tener en cuenta: solo se deben poner los objetos administrados que 
                ' se han creado en esta clase y exclusivamente en esta clase
                ' NO hay que liberarse de los objetos que me hayan podido pasado por el 
                ' constructor

                LiberarRecursosNoAdministrados()
                If DirectorioInicialDI IsNot Nothing Then
                    DirectorioInicialDI = Nothing
                End If
                If DirectorioParaEnviarDI IsNot Nothing Then
                    _DirectorioParaEnviarDI = Nothing
                End If

                MyBase.Dispose(True)
            Else
                'Libero recursos no administrados
                LiberarRecursosNoAdministrados()
            End If

        End If
    End Sub

    ''' <summary>
    ''' No me he fabricado recursos administrados
    ''' Asi que en el caso llamar a este método no hace nada
    ''' </summary>
    Private Sub LiberarRecursosNoAdministrados()

    End Sub

#End Region

End Class
