Namespace Util.Ficheros.Busquedas
    ''' <summary>
    ''' Qué admite una búsqueda de ficheros. Todo False por defecto.
    ''' </summary>
    Public Class OpcionesDeBusquedaVO
        Implements IDisposable

        ''' <summary>
        ''' Read by BuscarFicherosCqsTask to decide whether to descend into subdirectories.
        ''' </summary>
        Public Property PermitirBusquedasRecursivasEnSubdirectorios As Boolean
        ''' <summary>
        ''' A directory with no parent counts as a drive root.
        ''' </summary>
        Public Property PermitirDirectoriosRaizDeUnidades As Boolean
        ''' <summary>
        ''' Empty means holding neither files nor subdirectories.
        ''' </summary>
        Public Property PermitirDirectoriosVacios As Boolean
        Public Property PermitirDirectoriosReadOnly As Boolean
        Public Property PermitirDirectoriosOcultos As Boolean
        Public Property PermitirDirectoriosQueNoExistenEnDisco As Boolean
        Public Property PermitirFicherosVacios As Boolean
        Public Property PermitirFicherosReadOnly As Boolean
        Public Property PermitirFicherosOcultos As Boolean
        ''' <summary>
        ''' Decides what happens to a file that was listed but is gone when checked.
        ''' </summary>
        Public Property PermitirFicherosQueNoExistenEnDisco As Boolean

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
