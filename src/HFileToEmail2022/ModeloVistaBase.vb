Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces

''' <summary>
''' Abstract base for view models; only subclasses can call the protected constructor.
''' </summary>
Public MustInherit Class ModeloVistaBase
    Inherits ImplementacionINotifyDataErrorInfo

    Protected Sub New()
        MyBase.New()
    End Sub


#Region "IDisposable Support"
    Private _disposedValue As Boolean ' Detectar llamadas redundantes

    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            ' Set before releasing, so repeated calls skip the body and the base Dispose runs
            ' once.
            Me._disposedValue = True
            If disposing Then
                '   Libera todos los objetos administrados usados por el objeto
            End If

            '   Llama al metodo de la clase padre para liberar todos los objetos administrados usados por el objeto
            MyBase.Dispose(True)
        End If
    End Sub

#End Region

End Class
