Imports System.IO

Namespace Util.IO.Varios
    ''' <summary>
    ''' Comando que cambia de nombre (o mueve) un fichero. Un destino que ya existe se sustituye.
    ''' </summary>
    Public Class FileRenameCqs2021
        Implements IDisposable

        Private ReadOnly campoOrigen As FileInfo
        Private ReadOnly campoDestino As FileInfo

        Public Sub New(paramOrigen As FileInfo, paramDestino As FileInfo)
            campoOrigen = paramOrigen
            campoDestino = paramDestino
        End Sub

        Public Sub ExecuteTrabajo()
            File.Move(campoOrigen.FullName, campoDestino.FullName, True)
        End Sub

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Comando que borra un fichero.
    ''' </summary>
    Public Class FileDeleteCqs
        Implements IDisposable

        Private ReadOnly campoFichero As FileInfo

        Public Sub New(paramFichero As FileInfo)
            campoFichero = paramFichero
        End Sub

        Public Sub ExecuteTrabajo()
            File.Delete(campoFichero.FullName)
        End Sub

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
