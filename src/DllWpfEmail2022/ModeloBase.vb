Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces

''' <summary>
''' Clase Modelo Base para realizar validaciones.
''' Las clases MODELO tendrán que heredar de esta clase la cual implementa la libreria
''' </summary>
Public Class ModeloBase
    Inherits ImplementacionINotifyDataErrorInfo

    Protected Sub New()
        MyBase.New()
    End Sub
#Region "Dispose(Boolean) - Patrón Dispose - Reset to default"
    ''' <summary>
    ''' Atributo para controlar si la ya he llamado a la Liberacion del Objeto de Dispose
    ''' </summary>
    Dim _disposedValue As Boolean ' Para detectar llamadas redundantes

    ''' <summary>
    ''' This class keeps its own flag apart from the base, so the base Dispose is reached at
    ''' most once from here, always with True whatever disposing is.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            _disposedValue = True
            If disposing Then

            End If
            ' --- al final ---
            ' Se llama a la implementación de la clase Base
            MyBase.Dispose(True)
        End If
    End Sub

#End Region

End Class ' modeloBase
' ---  End of File ---
