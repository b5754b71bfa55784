Imports System.ComponentModel
Imports Dll_Wpf_Email_2022.Email
Imports H_FileToEmail2022.Util.Menus

Class MainWindow

    ''' <summary>
    ''' The version object is only needed to build the title, so it is disposed right away.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Using version As New GetVersionInfo()
            Me.Title = version.GetNombreVersionFechaCompilacion
        End Using
    End Sub

    Private Sub MenuNuevo_Click(sender As Object, e As RoutedEventArgs) Handles MenuNuevo.Click
        Me.UcMailFicheros.Reset()
    End Sub

    ''' <summary>
    ''' Abre los datos del servidor SMTP guardados y los guarda si se aceptan, como HacerTarea.
    ''' </summary>
    Private Sub MenuServidorSmtp_Click(sender As Object, e As RoutedEventArgs) Handles MenuServidorSmtp.Click
        ' Stored values are loaded before the dialog so it shows them. ShowDialog returns False or
        ' Nothing on cancel, and Nothing = True is not True, so only an accepted dialog saves.
        Using hostEntidad As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
            hostEntidad.LoadMemento()
            Dim resultado As Boolean? = hostEntidad.ShowDialog()
            If resultado = True Then hostEntidad.SaveMemento()
        End Using
    End Sub

    Private Sub MenuAcercaDe_Click(sender As Object, e As RoutedEventArgs) Handles MenuAcercaDe.Click
        MessageBox.Show(TextoDescripcionAplicacion.GetDescripcion(), Me.Title, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub UcMailFicheros_ZBotonClosePulsado(sender As Object, e As RoutedEventArgs) Handles UcMailFicheros.ZBotonClosePulsado
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, including the one triggered by the control's close button, so the
    ''' control's state is saved however the window ends.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Me.UcMailFicheros.SaveMemento()
    End Sub

End Class
