Imports System.IO

Namespace Util.Log
    ''' <summary>
    ''' Añade líneas con fecha y tipo al fichero [nombre].log, junto al programa. Cada entrada abre,
    ''' escribe y cierra el fichero bajo un cerrojo compartido, así que varios hilos y varios objetos
    ''' pueden escribir a la vez.
    ''' </summary>
    Public Class LogSencillo2020
        Implements ILogSencillo2020

        Private Shared ReadOnly cerrojo As New Object
        Private ReadOnly campoRutaFichero As String

        Public Property ZClienteQueEjecutaEsteLog As String Implements ILogSencillo2020.ZClienteQueEjecutaEsteLog

        Public Sub New(paramNombre As String)
            campoRutaFichero = Path.Combine(AppContext.BaseDirectory, $"{paramNombre}.log")
        End Sub

        Public Sub WriteEntry(paramTexto As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry
            ' Sin argumentos el texto va tal cual, aunque tenga llaves.
            If paramArgumentos IsNot Nothing AndAlso paramArgumentos.Length > 0 Then
                paramTexto = String.Format(paramTexto, paramArgumentos)
            End If
            Escribir("ENTRADA", paramTexto)
        End Sub

        Public Sub WriteEntryInfo(paramTexto As String) Implements ILogSencillo2020.WriteEntryInfo
            Escribir("INFO", paramTexto)
        End Sub

        Public Sub WriteEntryError(paramTexto As String) Implements ILogSencillo2020.WriteEntryError
            Escribir("ERROR", paramTexto)
        End Sub

        ''' <summary>
        ''' Cada entrada ya queda cerrada en disco, así que no hay nada pendiente que cerrar.
        ''' </summary>
        Public Sub Close() Implements ILogSencillo2020.Close
        End Sub

        Private Sub Escribir(paramTipo As String, paramTexto As String)
            Dim cliente As String = If(String.IsNullOrWhiteSpace(ZClienteQueEjecutaEsteLog), String.Empty, $"{ZClienteQueEjecutaEsteLog} ")
            Dim linea As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} [{paramTipo,-7}] {cliente}{paramTexto}{Environment.NewLine}"
            SyncLock cerrojo
                File.AppendAllText(campoRutaFichero, linea)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' El mismo log, pero no escribe nada: para cuando no se quiere log.
    ''' </summary>
    Public Class LogSencillo2020Null
        Implements ILogSencillo2020

        Public Property ZClienteQueEjecutaEsteLog As String Implements ILogSencillo2020.ZClienteQueEjecutaEsteLog

        Public Sub WriteEntry(paramTexto As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry
        End Sub

        Public Sub WriteEntryInfo(paramTexto As String) Implements ILogSencillo2020.WriteEntryInfo
        End Sub

        Public Sub WriteEntryError(paramTexto As String) Implements ILogSencillo2020.WriteEntryError
        End Sub

        Public Sub Close() Implements ILogSencillo2020.Close
        End Sub
    End Class
End Namespace
