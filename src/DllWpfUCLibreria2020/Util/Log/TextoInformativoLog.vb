Namespace Util.Log
    Public Class TextoInformativoLog
        ''' <summary>
        ''' Une en una línea: Correcto o ERROR, el origen, el tipo, el mensaje y el de la excepción.
        ''' Las partes que llegan como Nothing o en blanco no aparecen.
        ''' </summary>
        Public Shared Function ComponerMensaje(paramEsCorrecto As Boolean,
                                               paramExcepcion As Exception,
                                               paramOrigen As String,
                                               paramTipo As String,
                                               paramMensaje As String) As String
            Dim partes As New List(Of String) From {If(paramEsCorrecto, "Correcto", "ERROR")}
            If Not String.IsNullOrWhiteSpace(paramOrigen) Then partes.Add($"[{paramOrigen}]")
            If Not String.IsNullOrWhiteSpace(paramTipo) Then partes.Add(paramTipo)
            If Not String.IsNullOrWhiteSpace(paramMensaje) Then partes.Add(paramMensaje)
            If paramExcepcion IsNot Nothing Then partes.Add(paramExcepcion.Message)
            Return String.Join(" - ", partes)
        End Function
    End Class
End Namespace
