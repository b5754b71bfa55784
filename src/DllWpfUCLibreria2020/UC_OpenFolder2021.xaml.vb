Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' La ruta de una carpeta: se escribe o se elige con el diálogo de carpetas. ZTextChanged avisa
''' mientras se escribe; ZValueChanged, cuando se elige una carpeta o se sale tras cambiarla.
''' </summary>
Public Class UC_OpenFolder2021

    ''' <summary>
    ''' Set on every edit and cleared whenever ZValueChanged is raised, so leaving the box raises it
    ''' only for text changed since the last notice.
    ''' </summary>
    Private campoHayCambios As Boolean

    Private Shared ReadOnly ZTextChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZTextChanged", RoutingStrategy.Bubble, GetType(TextChangedEventHandler), GetType(UC_OpenFolder2021))

    ''' <summary>
    ''' Handlers are stored under a routed event that bubbles to parent elements; the RaiseEvent
    ''' block is empty, so the control raises it through Me.RaiseEvent.
    ''' </summary>
    Public Custom Event ZTextChanged As TextChangedEventHandler
        AddHandler(ByVal value As TextChangedEventHandler)
            Me.AddHandler(ZTextChangedEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As TextChangedEventHandler)
            Me.RemoveHandler(ZTextChangedEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        End RaiseEvent
    End Event

    Private Shared ReadOnly ZValueChangedEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZValueChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_OpenFolder2021))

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
    ''' The flag is cleared first, so a later LostFocus does not raise a second notice for the same
    ''' text.
    ''' </summary>
    Protected Sub ZOnValueChanged()
        campoHayCambios = False
        Me.RaiseEvent(New RoutedEventArgs(ZValueChangedEvent))
    End Sub

    Public Property ZText As String
        Get
            Return Me.TextBoxCarpeta.Text
        End Get
        Set(value As String)
            Me.TextBoxCarpeta.Text = value
        End Set
    End Property

    Private Sub TextBoxCarpeta_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxCarpeta.TextChanged
        campoHayCambios = True
        ' Re-raises the edit as the control's own routed event, keeping the TextBox's undo action
        ' and changes.
        Me.RaiseEvent(New TextChangedEventArgs(ZTextChangedEvent, e.UndoAction, e.Changes))
    End Sub

    Private Sub TextBoxCarpeta_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBoxCarpeta.LostFocus
        If campoHayCambios Then Me.ZOnValueChanged()
    End Sub

    Private Sub ButtonElegirCarpeta_Click(sender As Object, e As RoutedEventArgs) Handles ButtonElegirCarpeta.Click
        Dim dialogo As New Microsoft.Win32.OpenFolderDialog With {.Title = "Carpeta con los ficheros que se envían"}
        ' The dialog starts in the typed folder only when that folder exists.
        If Directory.Exists(Me.ZText) Then dialogo.InitialDirectory = Me.ZText
        If dialogo.ShowDialog() = True Then
            ' Setting ZText fires TextChanged and sets the flag, and the next line clears it, so
            ' choosing a folder gives exactly one ZValueChanged.
            Me.ZText = dialogo.FolderName
            Me.ZOnValueChanged()
        End If
    End Sub

End Class
