Imports System.IO
Imports System.Threading
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

Namespace Util.Ficheros.Busquedas
    ''' <summary>
    ''' Busca los ficheros de un directorio que admiten las opciones y los deja en
    ''' ListaFicherosOfFileInfo. Entra en los subdirectorios solo si las opciones lo permiten.
    ''' </summary>
    Public Class BuscarFicherosCqsTask
        Inherits Task.VariablesTaskBase

        Private ReadOnly campoOpciones As OpcionesDeBusquedaVO
        Private ReadOnly campoDirectorio As DirectoryInfo

        ''' <summary>
        ''' Files in visiting order: a directory's own files come before those of its
        ''' subdirectories.
        ''' </summary>
        Public Property ListaFicherosOfFileInfo As New List(Of FileInfo)

        Public Sub New(paramOpciones As OpcionesDeBusquedaVO,
                       paramDirectorio As DirectoryInfo,
                       paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                       paramTokenCancelacion As CancellationToken)
            MyBase.New()
            campoOpciones = paramOpciones
            campoDirectorio = paramDirectorio
            Progress = paramProgress
            TokenCancelacion = paramTokenCancelacion
        End Sub

        Public Sub ExecuteTrabajo()
            TaskStatus = System.Threading.Tasks.TaskStatus.Running
            IsBusy = True
            ' Replaced on each run so that results of earlier runs are not kept.
            ListaFicherosOfFileInfo = New List(Of FileInfo)
            Buscar(campoDirectorio)
            ' The final status is read from the token once the search returns, whatever point it
            ' reached.
            TaskStatus = If(TokenCancelacion.IsCancellationRequested, System.Threading.Tasks.TaskStatus.Canceled, System.Threading.Tasks.TaskStatus.RanToCompletion)
            IsBusy = False
        End Sub

        Private Sub Buscar(paramDirectorio As DirectoryInfo)
            ' A rejected directory is not searched, and neither are its subdirectories, since the
            ' recursion below is skipped too.
            If Not DirectorioPermitido(paramDirectorio) Then Return

            Dim ficheros As FileInfo() = paramDirectorio.GetFiles()
            ' Counters are reset for each directory, so progress refers to the directory being
            ' searched and the total is its file count.
            campoPorcentajeTareaRealizada = 0
            campoPorcentajeValor100x100Trabajo = ficheros.Length
            For Each fichero As FileInfo In ficheros
                ' Stops examining this directory's files; files already added stay in the list.
                If TokenCancelacion.IsCancellationRequested Then Return
                ' Counted before the filter, so progress reflects files examined: finding the 4th
                ' of 10 files reports 4 of 10, rejected files included.
                campoPorcentajeTareaRealizada += 1
                If Not FicheroPermitido(fichero) Then Continue For

                ListaFicherosOfFileInfo.Add(fichero)
                If Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = ComponerMensajeParaErrorContent(True, Nothing, Nothing, Nothing, $"Búsqueda - Encontrado el fichero [{fichero.Name}]")
                    Progress.Report(ProcentajeEvent)
                End If
            Next

            ' Depth first: each subdirectory is searched completely before the next one.
            If campoOpciones.PermitirBusquedasRecursivasEnSubdirectorios Then
                For Each subdirectorio As DirectoryInfo In paramDirectorio.GetDirectories()
                    Buscar(subdirectorio)
                Next
            End If
        End Sub

        Private Function DirectorioPermitido(paramDirectorio As DirectoryInfo) As Boolean
            paramDirectorio.Refresh()
            ' Un directorio que no existe no tiene ficheros que dar, lo permitan o no las opciones.
            If Not paramDirectorio.Exists Then Return False
            ' A directory with no parent is the root of a drive.
            If paramDirectorio.Parent Is Nothing AndAlso Not campoOpciones.PermitirDirectoriosRaizDeUnidades Then Return False
            ' Empty means no files and no subdirectories; Any stops at the first entry found.
            If Not paramDirectorio.EnumerateFileSystemInfos().Any() AndAlso Not campoOpciones.PermitirDirectoriosVacios Then Return False
            If paramDirectorio.Attributes.HasFlag(FileAttributes.ReadOnly) AndAlso Not campoOpciones.PermitirDirectoriosReadOnly Then Return False
            ' Reached only when every earlier check passed; a hidden directory passes only if the
            ' option allows it.
            Return Not paramDirectorio.Attributes.HasFlag(FileAttributes.Hidden) OrElse campoOpciones.PermitirDirectoriosOcultos
        End Function

        Private Function FicheroPermitido(paramFichero As FileInfo) As Boolean
            paramFichero.Refresh()
            ' A file listed by GetFiles but gone by the time of Refresh is kept only if that
            ' option allows it.
            If Not paramFichero.Exists Then Return campoOpciones.PermitirFicherosQueNoExistenEnDisco
            If paramFichero.Length = 0 AndAlso Not campoOpciones.PermitirFicherosVacios Then Return False
            If paramFichero.IsReadOnly AndAlso Not campoOpciones.PermitirFicherosReadOnly Then Return False
            Return Not paramFichero.Attributes.HasFlag(FileAttributes.Hidden) OrElse campoOpciones.PermitirFicherosOcultos
        End Function
    End Class
End Namespace
