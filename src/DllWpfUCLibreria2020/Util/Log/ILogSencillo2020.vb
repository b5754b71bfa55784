Namespace Util.Log
    ''' <summary>
    ''' Log de actividad de un proceso.
    ''' </summary>
    Public Interface ILogSencillo2020
        Property ZClienteQueEjecutaEsteLog As String
        Sub WriteEntry(paramTexto As String, ParamArray paramArgumentos() As Object)
        Sub WriteEntryInfo(paramTexto As String)
        Sub WriteEntryError(paramTexto As String)
        Sub Close()
    End Interface
End Namespace
