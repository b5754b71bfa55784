Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Un texto de una línea. ZValueChanged avisa de cada cambio.
''' </summary>
Public Class Uc_Wpf_TxtBoxUnaLinea2020

    ''' <summary>
    ''' Bubbles and carries no text, so handlers read ZText.
    ''' </summary>
    Private Shared ReadOnly ZValueChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZValueChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(Uc_Wpf_TxtBoxUnaLinea2020))

    Public Custom Event ZValueChanged As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZValueChangedEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZValueChangedEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Reads and writes the inner TextBox directly; setting a different text raises ZValueChanged.
    ''' </summary>
    Public Property ZText As String
        Get
            Return Me.TextBoxUnaLinea.Text
        End Get
        Set(value As String)
            Me.TextBoxUnaLinea.Text = value
        End Set
    End Property

    Public Property ZSpellCheck As Boolean
        Get
            Return Me.TextBoxUnaLinea.SpellCheck.IsEnabled
        End Get
        Set(value As Boolean)
            Me.TextBoxUnaLinea.SpellCheck.IsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing goes through TextChanged, so ZValueChanged is raised when there was text to remove.
    ''' </summary>
    Public Sub ZClear()
        Me.TextBoxUnaLinea.Clear()
    End Sub

    ''' <summary>
    ''' Raised on every keystroke and every programmatic change, not only when editing ends.
    ''' </summary>
    Private Sub TextBoxUnaLinea_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxUnaLinea.TextChanged
        Me.RaiseEvent(New RoutedEventArgs(ZValueChangedEvent))
    End Sub

End Class
