Imports System.Globalization
Imports System.IO

Namespace Util.Ini
    ''' <summary>
    ''' Fichero [nombre].ini junto al programa, con secciones [seccion] y líneas clave=valor. Como el
    ''' API de perfiles de Windows: cada WriteValue graba el fichero al momento y cada Get lo lee de
    ''' nuevo, así que dos objetos abiertos sobre el mismo fichero no deshacen lo que escribe el otro.
    ''' Un Get devuelve su valor por defecto si la clave falta o su texto no se puede convertir.
    ''' Los números van en la cultura invariante.
    ''' </summary>
    Public Class IniFile
        Implements IDisposable

        Private Shared ReadOnly cerrojo As New Object
        Private ReadOnly campoRutaFichero As String

        Public Sub New(paramNombre As String)
            campoRutaFichero = Path.Combine(AppContext.BaseDirectory, $"{paramNombre}.ini")
        End Sub

#Region "Leer"
        Public Function GetString(paramSeccion As String, paramClave As String, paramPorDefecto As String) As String
            SyncLock cerrojo
                Dim lineas As List(Of String) = LeerLineas()
                Dim indice As Integer = BuscarLinea(lineas, paramSeccion, paramClave)
                If indice < 0 Then Return paramPorDefecto
                Return lineas(indice).Substring(lineas(indice).IndexOf("="c) + 1).Trim()
            End SyncLock
        End Function

        Public Function GetInt32(paramSeccion As String, paramClave As String, paramPorDefecto As Integer) As Integer
            Dim valor As Integer
            If Integer.TryParse(GetString(paramSeccion, paramClave, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetDouble(paramSeccion As String, paramClave As String, paramPorDefecto As Double) As Double
            Dim valor As Double
            If Double.TryParse(GetString(paramSeccion, paramClave, Nothing), NumberStyles.Float, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetBoolean(paramSeccion As String, paramClave As String, paramPorDefecto As Boolean) As Boolean
            Dim valor As Boolean
            If Boolean.TryParse(GetString(paramSeccion, paramClave, Nothing), valor) Then Return valor
            Return paramPorDefecto
        End Function
#End Region

#Region "Escribir"
        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As String)
            SyncLock cerrojo
                Dim lineas As List(Of String) = LeerLineas()
                Dim nuevaLinea As String = $"{paramClave}={paramValor}"
                Dim indice As Integer = BuscarLinea(lineas, paramSeccion, paramClave)
                If indice >= 0 Then
                    lineas(indice) = nuevaLinea
                Else
                    Dim cabecera As Integer = BuscarLinea(lineas, paramSeccion, Nothing)
                    If cabecera < 0 Then
                        lineas.Add($"[{paramSeccion}]")
                        lineas.Add(nuevaLinea)
                    Else
                        lineas.Insert(cabecera + 1, nuevaLinea)
                    End If
                End If
                File.WriteAllLines(campoRutaFichero, lineas)
            End SyncLock
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Integer)
            WriteValue(paramSeccion, paramClave, paramValor.ToString(CultureInfo.InvariantCulture))
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Double)
            WriteValue(paramSeccion, paramClave, paramValor.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Boolean)
            WriteValue(paramSeccion, paramClave, paramValor.ToString())
        End Sub

        ''' <summary>
        ''' Cada WriteValue ya está en disco, así que no queda nada que volcar.
        ''' </summary>
        Public Sub Flush()
        End Sub
#End Region

#Region "Privados"
        Private Function LeerLineas() As List(Of String)
            If Not File.Exists(campoRutaFichero) Then Return New List(Of String)
            Return File.ReadAllLines(campoRutaFichero).ToList()
        End Function

        ''' <summary>
        ''' Índice de la línea clave=valor de la sección, o de la cabecera de la sección si la clave
        ''' es Nothing; -1 si no está. Secciones y claves no distinguen mayúsculas.
        ''' </summary>
        Private Shared Function BuscarLinea(paramLineas As List(Of String), paramSeccion As String, paramClave As String) As Integer
            Dim enLaSeccion As Boolean = False
            For indice As Integer = 0 To paramLineas.Count - 1
                Dim linea As String = paramLineas(indice).Trim()
                If linea.StartsWith("[") AndAlso linea.EndsWith("]") Then
                    enLaSeccion = String.Equals(linea.Substring(1, linea.Length - 2).Trim(), paramSeccion, StringComparison.OrdinalIgnoreCase)
                    If enLaSeccion AndAlso paramClave Is Nothing Then Return indice
                ElseIf enLaSeccion AndAlso paramClave IsNot Nothing AndAlso linea.Contains("="c) Then
                    If String.Equals(linea.Substring(0, linea.IndexOf("="c)).Trim(), paramClave, StringComparison.OrdinalIgnoreCase) Then Return indice
                End If
            Next
            Return -1
        End Function
#End Region

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
