' Exception type for data-access errors whose constructors insist on a non-blank message or a
' non-null inner exception, throwing ArgumentException otherwise; the serialization constructor
' lets it cross serialization boundaries.
Namespace LayerAccesoDatos
<Serializable()>
Public Class CRUDException
    Inherits Exception
    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal message As String)
        MyBase.New(message)
        If String.IsNullOrWhiteSpace(message) Then
            Throw New ArgumentException("Falta un mensaje describiendo el error", message)
        End If
    End Sub

    Sub New(ByVal innerException As Exception)
        ' The null-conditional keeps a null inner exception from failing with
        ' NullReferenceException in the base call, so the check below can run and throw
        ' ArgumentException.
        MyBase.New(innerException?.Message, innerException)
        If innerException Is Nothing Then
            Throw New ArgumentException("Falta el objeto 'Exception' que contiene el error", innerException)
        End If
    End Sub

    Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        If String.IsNullOrWhiteSpace(message) Then
            Throw New ArgumentException("Falta un mensaje describiendo el error", message)
        End If
        If innerException Is Nothing Then
            Throw New ArgumentException("Falta el objeto 'Exception' que contiene el error", innerException)
        End If
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
