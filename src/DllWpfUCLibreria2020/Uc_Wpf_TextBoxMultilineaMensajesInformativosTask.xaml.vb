Imports System.Windows.Controls
Imports System.Windows.Media
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

''' <summary>
''' Mensajes de una tarea, de solo lectura, sobre una barra con su progreso.
''' </summary>
Public Class Uc_Wpf_TextBoxMultilineaMensajesInformativosTask

    Public WriteOnly Property ZTextoInformes As String
        Set(value As String)
            Me.TextBoxInformes.Text = value
        End Set
    End Property

    Public ReadOnly Property ZText As String
        Get
            Return Me.TextBoxInformes.Text
        End Get
    End Property

    Public Property ZSelectionStart As Integer
        Get
            Return Me.TextBoxInformes.SelectionStart
        End Get
        Set(value As Integer)
            Me.TextBoxInformes.SelectionStart = value
        End Set
    End Property

    Public Property ZSelectionLength As Integer
        Get
            Return Me.TextBoxInformes.SelectionLength
        End Get
        Set(value As Integer)
            Me.TextBoxInformes.SelectionLength = value
        End Set
    End Property

    Public Property ZSpellCheck As Boolean
        Get
            Return Me.TextBoxInformes.SpellCheck.IsEnabled
        End Get
        Set(value As Boolean)
            Me.TextBoxInformes.SpellCheck.IsEnabled = value
        End Set
    End Property

    Public Sub ZClear()
        Me.TextBoxInformes.Clear()
        Me.ProgressBarTarea.Value = 0
        Me.ZClearErrror()
    End Sub

    ''' <summary>
    ''' Muestra el texto como error, con fondo naranja.
    ''' </summary>
    Public Sub ZWriteEntryError(paramTexto As String)
        Me.TextBoxInformes.Text = paramTexto
        Me.TextBoxInformes.Background = New SolidColorBrush(Colors.Orange)
    End Sub

    ''' <summary>
    ''' Vuelve al fondo normal; el texto queda hasta el siguiente mensaje.
    ''' </summary>
    Public Sub ZClearErrror()
        Me.TextBoxInformes.ClearValue(TextBox.BackgroundProperty)
    End Sub

    ''' <summary>
    ''' La barra en ValorParcial de Valor100Por100 (0 si el total es 0, como mucho el 100 %) y el
    ''' Identificador añadido como una línea más.
    ''' </summary>
    Public Sub ZActualizaDatos(paramPorcentaje As PorcentajeRealizadoEventArgs)
        If paramPorcentaje.Valor100Por100 > 0 Then
            Me.ProgressBarTarea.Value = Math.Min(100, paramPorcentaje.ValorParcial * 100.0 / paramPorcentaje.Valor100Por100)
        Else
            Me.ProgressBarTarea.Value = 0
        End If
        Me.AñadirLinea(paramPorcentaje.Identificador)
    End Sub

    Public Sub ZActualizaDatosProcesoTerminado(paramTexto As String)
        Me.ProgressBarTarea.Value = 100
        Me.AñadirLinea(paramTexto)
    End Sub

    Private Sub AñadirLinea(paramTexto As String)
        If String.IsNullOrWhiteSpace(paramTexto) Then Return
        Me.TextBoxInformes.AppendText(paramTexto & Environment.NewLine)
        Me.TextBoxInformes.ScrollToEnd()
    End Sub

End Class
