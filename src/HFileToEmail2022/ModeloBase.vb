Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces

''' <summary>
''' Base for model classes, so they share one Dispose path through
''' ImplementacionINotifyDataErrorInfo.
''' </summary>
Public Class ModeloBase
    Inherits ImplementacionINotifyDataErrorInfo

    Protected Sub New()
        MyBase.New()
    End Sub


#Region "IDisposable Support"
    Private _disposedValue As Boolean ' Detectar llamadas redundantes

    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            ' The flag is set first, so a repeated call skips the body.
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
