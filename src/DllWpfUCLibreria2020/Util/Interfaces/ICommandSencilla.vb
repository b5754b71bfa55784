Namespace Util.Interfaces
    ''' <summary>
    ''' Comando sencillo: CanExecute dice si se puede lanzar y ExecuteTrabajo hace el trabajo.
    ''' </summary>
    Public Interface ICommandSencilla
        Event CanExecuteChanged As EventHandler
        Function CanExecute() As Boolean
        Sub ExecuteTrabajo()
    End Interface
End Namespace
