Namespace Util.Interfaces
    ''' <summary>
    ''' Clase base de los modelos y modelos de vista. Solo aporta el patrón Dispose que sus hijas
    ''' sobrescriben.
    ''' </summary>
    Public Class ImplementacionINotifyDataErrorInfo
        Implements IDisposable

        Protected Sub New()
            MyBase.New()
        End Sub

#Region "IDisposable Support"
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' No retiene nada que liberar.
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
