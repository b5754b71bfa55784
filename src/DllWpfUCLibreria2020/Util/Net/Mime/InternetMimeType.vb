Namespace Util.Net.Mime
    ''' <summary>
    ''' Un tipo MIME y la extensión a la que corresponde.
    ''' </summary>
    Public Class MimeTypeVO
        Public Property Extension As String
        Public Property CadenaMime As String
    End Class

    ''' <summary>
    ''' Busca el tipo MIME de una extensión en una pequeña tabla propia de extensiones comunes.
    ''' </summary>
    Public Class InternetMimeType
        Implements IDisposable

        Private Shared ReadOnly TablaMime As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {".txt", "text/plain"}, {".htm", "text/html"}, {".html", "text/html"}, {".csv", "text/csv"},
            {".xml", "application/xml"}, {".pdf", "application/pdf"}, {".zip", "application/zip"},
            {".doc", "application/msword"}, {".xls", "application/vnd.ms-excel"},
            {".docx", "application/vnd.openxmlformats-officedocument.wordprocessingml.document"},
            {".xlsx", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"},
            {".jpg", "image/jpeg"}, {".jpeg", "image/jpeg"}, {".png", "image/png"}, {".gif", "image/gif"},
            {".mp3", "audio/mpeg"}, {".mp4", "video/mp4"}
        }

        ''' <summary>
        ''' Acepta ".pdf" o "pdf", en mayúsculas o minúsculas. Lista vacía si no la conoce.
        ''' </summary>
        Public Function BuscarTipoMimeInventado(paramExtension As String) As List(Of MimeTypeVO)
            Dim resultado As New List(Of MimeTypeVO)
            If String.IsNullOrWhiteSpace(paramExtension) Then Return resultado
            Dim extension As String = paramExtension.Trim()
            If Not extension.StartsWith(".") Then extension = $".{extension}"
            Dim cadenaMime As String = Nothing
            If TablaMime.TryGetValue(extension, cadenaMime) Then
                resultado.Add(New MimeTypeVO With {.Extension = extension.ToLowerInvariant(), .CadenaMime = cadenaMime})
            End If
            Return resultado
        End Function

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
