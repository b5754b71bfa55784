Imports System.IO
Imports System.Threading
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros
Imports Dll_Wpf_UC_Libreria_2020.Util.Task

''' <summary>
''' Parte un fichero en trozos consecutivos de, como mucho, limiteBytes. Los trozos se graban en el
''' directorio de salida como [nombre].[número].multipart, así que cada uno conserva un nombre propio
''' cuando ZipFichero2021 le cambia la extensión a .zip. Junto a ellos graba
''' [nombre]_recuperacion02.txt, el BAT (copy /b) que reconstruye el original una vez renombrado a .bat.
''' </summary>
Public Class PartirArchivosCQS
    Inherits VariablesTaskBase

#Region "Propiedades"
    Private ReadOnly campoDirectorioSalidaDI As DirectoryInfo
    Private ReadOnly campoFicheroFI As FileInfo
    ''' <summary>
    ''' Maximum size of each piece in bytes; it also sets how many pieces are expected and caps the
    ''' size of the copy buffer.
    ''' </summary>
    Private ReadOnly campoLimiteBytes As Integer
    Private ReadOnly campoSeEscribeLog As Boolean
    Private ReadOnly campoBorrarOriginal As Boolean

    ''' <summary>
    ''' Los trozos, en el orden en que se unen.
    ''' </summary>
    Public Property ListaFicherosMultipart As New List(Of FileInfo)
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Only stores the arguments; nothing touches the disk until ExecuteTrabajo runs.
    ''' </summary>
    Public Sub New(paramDirectorioSalidaDI As DirectoryInfo,
                   paramFicheroFI As FileInfo,
                   paramLimiteBytes As Integer,
                   paramSeEscribeLog As Boolean,
                   paramBorrarOriginal As Boolean,
                   paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                   paramTokenCancelacion As CancellationToken)
        MyBase.New()
        campoDirectorioSalidaDI = paramDirectorioSalidaDI
        campoFicheroFI = paramFicheroFI
        campoLimiteBytes = paramLimiteBytes
        campoSeEscribeLog = paramSeEscribeLog
        campoBorrarOriginal = paramBorrarOriginal
        ' Progress and TokenCancelacion belong to the base class; ExecuteTrabajo reads both once
        ' for each piece.
        Progress = paramProgress
        TokenCancelacion = paramTokenCancelacion
    End Sub
#End Region

#Region "Hacer el trabajo"
    Public Sub ExecuteTrabajo()
        TaskStatus = System.Threading.Tasks.TaskStatus.Running
        IsBusy = True
        ' A fresh list on each run, so a second call does not append to the pieces of the first.
        ListaFicherosMultipart = New List(Of FileInfo)
        Dim logProceso As ILogSencillo2020
        ' With logging off, a log object that writes nothing is used, so the rest of the method
        ' can log without checks.
        If campoSeEscribeLog Then
            logProceso = New LogSencillo2020($"InformeLog{NameOf(PartirArchivosCQS)}")
        Else
            logProceso = New LogSencillo2020Null()
        End If

        Try
            If Not campoDirectorioSalidaDI.Exists Then campoDirectorioSalidaDI.Create()
            ' This counter is both the progress value and the number in each piece's name.
            campoPorcentajeTareaRealizada = 0
            ' Pieces expected: a 250,000-byte file with a 100,000-byte limit gives Ceiling(2.5) =
            ' 3; an empty file still counts as 1.
            campoPorcentajeValor100x100Trabajo = CInt(Math.Max(1, Math.Ceiling(campoFicheroFI.Length / campoLimiteBytes)))
            logProceso.WriteEntryInfo($"Partiendo [{campoFicheroFI.FullName}] en [{campoPorcentajeValor100x100Trabajo}] trozos de [{campoLimiteBytes}] bytes")

            ' The buffer is never larger than one piece and holds at most 81,920 bytes, so a large
            ' limit does not load a whole piece into memory.
            Dim buffer(Math.Min(campoLimiteBytes, 81920) - 1) As Byte
            Using lector As FileStream = campoFicheroFI.OpenRead()
                ' A Do...Loop While body runs at least once, so an empty file still yields one
                ' empty piece.
                Do
                    ' Checked before each piece; on cancel, pieces already written stay on disk,
                    ' no recovery file is written and the original is kept, while Finally still
                    ' closes the log.
                    If TokenCancelacion.IsCancellationRequested Then
                        TaskStatus = System.Threading.Tasks.TaskStatus.Canceled
                        logProceso.WriteEntryInfo("Cancelado por el usuario")
                        Return
                    End If

                    ' Incremented before naming, so the first piece ends in .001.multipart.
                    campoPorcentajeTareaRealizada += 1
                    Dim trozo As New FileInfo(Path.Combine(campoDirectorioSalidaDI.FullName, $"{campoFicheroFI.Name}.{campoPorcentajeTareaRealizada:000}.multipart"))
                    Using escritor As FileStream = trozo.Create()
                        ' Reads until the piece holds campoLimiteBytes or the file ends; with a
                        ' 100,000 limit and an 81,920 buffer, one piece takes reads of 81,920 and
                        ' then 18,080.
                        Dim pendientes As Integer = campoLimiteBytes
                        Dim leidos As Integer = lector.Read(buffer, 0, Math.Min(pendientes, buffer.Length))
                        While leidos > 0
                            escritor.Write(buffer, 0, leidos)
                            pendientes -= leidos
                            ' Not reading once the piece is full leaves the stream on the first
                            ' byte of the next piece.
                            leidos = If(pendientes > 0, lector.Read(buffer, 0, Math.Min(pendientes, buffer.Length)), 0)
                        End While
                    End Using
                    ' Refresh so the stored FileInfo reports the file as just written.
                    trozo.Refresh()
                    ListaFicherosMultipart.Add(trozo)

                    Dim mensaje As String = ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Partiendo - Grabado el trozo [{trozo.Name}]")
                    logProceso.WriteEntryInfo(mensaje)
                    If Progress IsNot Nothing Then
                        ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                        ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                        ProcentajeEvent.Identificador = mensaje
                        Progress.Report(ProcentajeEvent)
                    End If
                Loop While lector.Position < lector.Length
            End Using

            ' Written after the loop, so it lists every piece.
            Dim ficheroRecuperacion As String = Path.Combine(campoDirectorioSalidaDI.FullName, $"{campoFicheroFI.Name}_recuperacion02.txt")
            File.WriteAllText(ficheroRecuperacion, TextoRecuperacion())
            logProceso.WriteEntryInfo($"Grabado [{ficheroRecuperacion}]")

            ' Deletion comes only after all pieces and the recovery text are written; an exception
            ' earlier skips it.
            If campoBorrarOriginal Then
                campoFicheroFI.Delete()
                logProceso.WriteEntryInfo($"Borrado el original [{campoFicheroFI.FullName}]")
            End If
            TaskStatus = System.Threading.Tasks.TaskStatus.RanToCompletion
        Catch ex As Exception
            ' The error is logged and rethrown, so the caller sees the failure with TaskStatus set
            ' to Faulted.
            TaskStatus = System.Threading.Tasks.TaskStatus.Faulted
            logProceso.WriteEntryError(ComponerMensajeParaErrorContent(False, ex, NameOf(PartirArchivosCQS), ex.GetType().Name, campoFicheroFI.FullName))
            Throw
        Finally
            logProceso.Close()
            IsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' El BAT de Windows que une los trozos, en orden, en el fichero original.
    ''' </summary>
    Private Function TextoRecuperacion() As String
        ' Bare quoted names, so the batch file works when run from the folder holding the pieces.
        Dim trozos As IEnumerable(Of String) = ListaFicherosMultipart.Select(Function(trozo) $"""{trozo.Name}""")
        Using escritor As New StringWriter()
            escritor.NewLine = vbCrLf
            escritor.WriteLine("@echo off")
            escritor.WriteLine($"rem Reconstruye [{campoFicheroFI.Name}] a partir de sus [{ListaFicherosMultipart.Count}] trozos")
            ' copy /b with the names joined by + concatenates the pieces in list order as binary,
            ' e.g. copy /b "datos.bin.001.multipart"+"datos.bin.002.multipart" "datos.bin".
            escritor.WriteLine($"copy /b {String.Join("+", trozos)} ""{campoFicheroFI.Name}""")
            escritor.WriteLine("pause")
            Return escritor.ToString()
        End Using
    End Function
#End Region

End Class
