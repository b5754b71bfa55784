' Base exception for view-model errors; every constructor is protected, so only derived classes
' create it, and each constructor that takes arguments throws ArgumentNullException when its
' message is blank or its inner exception is missing.
Imports System

<Serializable()>
Public Class ModeloVistaException
    Inherits Exception
    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal message As String)
        MyBase.New(message)
        If String.IsNullOrWhiteSpace(message) Then
            Throw New ArgumentNullException("message")
        End If
    End Sub

    Protected Sub New(ByVal innerException As Exception)
        ' The message is passed as Nothing, so the base Exception supplies its default message
        ' rather than the inner exception's.
        MyBase.New(Nothing, innerException)
        If innerException Is Nothing Then
            Throw New ArgumentNullException("inner")
        End If
    End Sub

    Protected Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        If String.IsNullOrWhiteSpace(message) Then
            Throw New ArgumentNullException("message")
        End If
        If innerException Is Nothing Then
            Throw New ArgumentNullException("inner")
        End If
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
