Namespace Util.Numeros
    ''' <summary>
    ''' Progreso de una tarea: ValorParcial hecho de Valor100Por100, y un texto que lo explica.
    ''' </summary>
    Public Class PorcentajeRealizadoEventArgs
        Inherits EventArgs

        Public Property Valor100Por100 As Integer
        Public Property ValorParcial As Integer
        Public Property Identificador As String
    End Class
End Namespace
