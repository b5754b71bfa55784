Imports System.Windows

''' <summary>
''' Botones Aceptar, Cancelar y Terminar. ZEstado decide cuáles están activos: Inicial, solo
''' Terminar; PreparadoGrabar, Aceptar y Terminar; EjecutandoProceso, solo Cancelar.
''' </summary>
Public Class UC_Wpf_BotonesAceptarCancelarTerminar

    ''' <summary>
    ''' Drives which buttons are enabled, through ZEstado.
    ''' </summary>
    Public Enum EstadoE
        Inicial
        PreparadoGrabar
        EjecutandoProceso
    End Enum

    ''' <summary>
    ''' The three events bubble, so a parent window can handle them without referencing the buttons.
    ''' </summary>
    Private Shared ReadOnly ZBotonAceptarPulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonAceptarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_Wpf_BotonesAceptarCancelarTerminar))

    ''' <summary>
    ''' Handlers go to the routed event; with the RaiseEvent block empty, the event is raised only
    ''' through Me.RaiseEvent in the click handlers.
    ''' </summary>
    Public Custom Event ZBotonAceptarPulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonAceptarPulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonAceptarPulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Private Shared ReadOnly ZBotonCancelarPulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonCancelarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_Wpf_BotonesAceptarCancelarTerminar))

    Public Custom Event ZBotonCancelarPulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonCancelarPulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonCancelarPulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Private Shared ReadOnly ZBotonClosePulsadoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("ZBotonClosePulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_Wpf_BotonesAceptarCancelarTerminar))

    Public Custom Event ZBotonClosePulsado As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(ZBotonClosePulsadoEvent, value)
        End AddHandler

        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonClosePulsadoEvent, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    Private campoEstado As EstadoE

    Public Property ZEstado As EstadoE
        Get
            Return campoEstado
        End Get
        Set(value As EstadoE)
            ' The stored state and the buttons change together: Inicial enables Terminar only,
            ' PreparadoGrabar enables Aceptar and Terminar, EjecutandoProceso enables Cancelar
            ' only.
            campoEstado = value
            Me.ButtonAceptar.IsEnabled = (value = EstadoE.PreparadoGrabar)
            Me.ButtonCancelar.IsEnabled = (value = EstadoE.EjecutandoProceso)
            Me.ButtonTerminar.IsEnabled = (value <> EstadoE.EjecutandoProceso)
        End Set
    End Property

    Public Sub New()
        Me.InitializeComponent()
        ' Goes through the property, not the field, so the buttons match the state from the start.
        Me.ZEstado = EstadoE.Inicial
    End Sub

    Private Sub ButtonAceptar_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAceptar.Click
        ' The state changes before the event is raised, so Aceptar cannot be pressed twice and
        ' Terminar is off while the handlers run; nothing in this control leaves
        ' EjecutandoProceso, so the host sets ZEstado when the process ends.
        Me.ZEstado = EstadoE.EjecutandoProceso
        Me.RaiseEvent(New RoutedEventArgs(ZBotonAceptarPulsadoEvent))
    End Sub

    Private Sub ButtonCancelar_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancelar.Click
        ' Only raises the event; the state stays EjecutandoProceso until the host changes it.
        Me.RaiseEvent(New RoutedEventArgs(ZBotonCancelarPulsadoEvent))
    End Sub

    Private Sub ButtonTerminar_Click(sender As Object, e As RoutedEventArgs) Handles ButtonTerminar.Click
        ' Closes nothing itself; the host decides what Terminar does.
        Me.RaiseEvent(New RoutedEventArgs(ZBotonClosePulsadoEvent))
    End Sub

End Class
