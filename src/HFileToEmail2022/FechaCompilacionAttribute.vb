' Assembly-level attribute holding a build date, supplied as text and parsed into a DateTime on
' construction.
Imports System

<AttributeUsage(AttributeTargets.Assembly)>
Public Class FechaCompilacionAttribute
    Inherits Attribute

#Region "Public Properties"

    Public Property FechaDeCompilacion() As DateTime
        Get
            Return m_FechaDeCompilacion
        End Get
        Set(ByVal value As DateTime)
            m_FechaDeCompilacion = value
        End Set
    End Property


#End Region

#Region "Private Variables"

    Private m_FechaDeCompilacion As DateTime

#End Region

    Public Sub New(ByVal paramFechaCompilacion As String)
        ' Parsing uses the current culture; unparseable text throws FormatException when the
        ' attribute is instantiated.
        FechaDeCompilacion = DateTime.Parse(paramFechaCompilacion)
    End Sub

End Class
