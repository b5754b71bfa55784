''' <summary>
''' Carries the outcome of a command run to event handlers: the parameter it received and any
''' exception it raised, both fixed at construction; IsValid is True exactly when no exception was
''' passed.
''' </summary>
Public Class DelegateCommandEjecutadoEventArgs
    Inherits System.EventArgs
    Private _ex As Exception = Nothing
    Private _parameter As Object = Nothing

    Public ReadOnly Property Exception As Object
        Get
            Return _ex
        End Get
    End Property

    Public ReadOnly Property Parameter As Object
        Get
            Return _parameter
        End Get
    End Property

    ReadOnly Property IsValid() As Boolean
        Get
            If _ex Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New(ByVal parameter As Object, ByVal ex As Exception)
        Me._ex = ex
        _parameter = parameter
    End Sub

End Class
