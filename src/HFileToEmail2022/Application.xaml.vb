Imports Dll_Wpf_UC_Libreria_2020.Util.Log

Class Application

    ''' <summary>
    ''' Log del programa, [ensamblado].log junto al programa. Se puede escribir desde cualquier hilo.
    ''' </summary>
    Private ReadOnly campoLog As ILogSencillo2020 = New LogSencillo2020(GetType(Application).Assembly.GetName().Name)

    Public Sub WriteEntryInfo(paramTexto As String)
        campoLog.WriteEntryInfo(paramTexto)
    End Sub

    Public Sub WriteEntryWarning(paramTexto As String)
        campoLog.WriteEntry("AVISO - {0}", paramTexto)
    End Sub

End Class
