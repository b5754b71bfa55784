' This window edits an SMTP sender's account, password, display name, host, port and SSL flag, and
' can send a test message from that account to itself. On initialization it clears the fields,
' restores size, position, topmost flag and state from an INI section named after the class, then
' fills the fields from a LandavelSmtpHostEntidad memento through FromVO. On closing it writes the
' geometry back, and only when DialogResult is True does it store ToVO's entity as the new
' memento. Routed command handlers run reset, help, test send, filling from
' LandavelSmtpHostEntidadQuadedex, accept and cancel. The send command is enabled only while the
' validation rule accepts the current fields.
#Region "Imports "

Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Net.Mail
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Reflection

Imports Dll_Wpf_UC_Libreria_2020.Util.Ini
Imports Dll_Wpf_Email_2022.Email

#End Region ' Imports namespaces

Partial Public Class WindowSMTP

#Region "Contructor "

    Public Sub New()

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Clearing first and reading second means the memento's values, copied by FromVO, are what the
    ''' user sees. If reading fails before FromVO, the fields stay empty.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Call Reset()

        Call LeerDatosVentanaDeIni()
    End Sub

    ''' <summary>
    ''' Runs on every close, whether accepted or cancelled. Geometry is always written, and the SMTP
    ''' data only when DialogResult is True. Any failure is wrapped and rethrown from Closing.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Call GuardarDatosVentanaEnIni()
    End Sub

    Private Sub LeerDatosVentanaDeIni()

        Try

            Dim sNombreDelFichero As String
            ' The file name is the module name without its extension, so a module named "Foo.dll"
            ' gives "Foo"; the section is the declaring type's name, WindowSMTP.
            ' GuardarDatosVentanaEnIni builds the same pair, so both methods address the same
            ' keys.
            sNombreDelFichero = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)

            Dim sNombreDeSeccion As String
            sNombreDeSeccion = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using objecIniFile As New Dll_Wpf_UC_Libreria_2020.Util.Ini.IniFile(sNombreDelFichero)

                ' A missing key returns the default 0, so on first use the XAML size and position
                ' are kept. A stored Left of 0 or less also skips restoring size and position.
                If objecIniFile.GetDouble(sNombreDeSeccion, "Left", 0) > 0 Then

                    ' When the window is centered on its owner, the stored position is ignored so
                    ' the centering holds, but the stored size is still applied.
                    If Not WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner Then
                        Me.Left = objecIniFile.GetDouble(sNombreDeSeccion, "Left", 0)
                        Me.Top = objecIniFile.GetDouble(sNombreDeSeccion, "Top", 0)
                    End If

                    Me.Width = objecIniFile.GetDouble(sNombreDeSeccion, "Width", 0)
                    Me.Height = objecIniFile.GetDouble(sNombreDeSeccion, "Height", 0)
                End If

                Me.Topmost = objecIniFile.GetBoolean(sNombreDeSeccion, "Topmost", False)
                ' The stored integer becomes the enum value. A missing key gives 0, which is
                ' WindowState.Normal.
                Me.WindowState = objecIniFile.GetInt32(sNombreDeSeccion, "WindowState", 0)

                ' Crear un "memento" para el almacenamiento interno
                Using DatosSmtpGoogle As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
                    ' Leer el "memento" del almacenamiento interno
                    DatosSmtpGoogle.LoadMemento()
                    ' The loaded entity is converted with its own ToVO and then copied field by
                    ' field into the textboxes and the SSL combo.
                    Me.FromVO(DatosSmtpGoogle.ToVO)
                End Using


                ' Guarda en el fichero "Ini" vacia el buffer
                objecIniFile.Flush()


            End Using

        Catch ex As Exception

            ' The message is framed between "---" and " /Eof" lines, and the original exception is
            ' kept as the inner exception.
            Using sw As New StringWriter()
                sw.WriteLine("---")
                sw.WriteLine("Ocurrió durante el proceso de Lectura de datos de 'INI' ")
                sw.WriteLine(ex.Message)
                sw.WriteLine(" /Eof")
                sw.Flush()
                Throw New Exception(sw.ToString(), ex)
            End Using

        End Try
    End Sub

    Private Sub GuardarDatosVentanaEnIni()

        Try

            Dim sNombreDelFichero As String
            sNombreDelFichero = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            Dim sNombreDeSeccion As String
            sNombreDeSeccion = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using objecIniFile As New Dll_Wpf_UC_Libreria_2020.Util.Ini.IniFile(sNombreDelFichero)

                ' When the window is maximized or minimized, RestoreBounds holds the normal-state
                ' rectangle. Saving it means the next open gets the un-maximized size, while the
                ' state itself is saved separately below.
                If Me.WindowState = System.Windows.WindowState.Normal Then
                    objecIniFile.WriteValue(sNombreDeSeccion, "Left", Me.Left)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Top", Me.Top)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Width", Me.Width)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Height", Me.Height)
                Else
                    objecIniFile.WriteValue(sNombreDeSeccion, "Left", Me.RestoreBounds.Left)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Top", Me.RestoreBounds.Top)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Width", Me.RestoreBounds.Width)
                    objecIniFile.WriteValue(sNombreDeSeccion, "Height", Me.RestoreBounds.Height)
                End If

                objecIniFile.WriteValue(sNombreDeSeccion, "Topmost", Me.Topmost)
                ' Stored as its number, the way LeerDatosVentanaDeIni reads it back with GetInt32.
                objecIniFile.WriteValue(sNombreDeSeccion, "WindowState", CInt(Me.WindowState))

                ' Guardar los datos capturados si se aceptó el diálogo
                If (Me.DialogResult = True) Then
                    ' Guardar datos

                    ' Crear un "memento" para el almacenamiento interno
                    Using GuardarDatosSmtpGoogle As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
                        ' Serializar el "memento" en el almacenamiento interno
                        GuardarDatosSmtpGoogle.FromVO(Me.ToVO)
                        ' ToVO turns an empty or non-numeric port into 0, which IsValid rejects,
                        ' so the dialog opens again on the next send.
                        GuardarDatosSmtpGoogle.SaveMemento()
                    End Using
                End If

                ' Guarda en el fichero "Ini" vacia el buffer
                objecIniFile.Flush()

            End Using

        Catch ex As Exception

            Using sw As New StringWriter()
                sw.WriteLine("---")
                sw.WriteLine("Ocurrió durante el proceso de escritura de datos de 'INI' ")
                sw.WriteLine(ex.Message)
                sw.WriteLine(" /Eof")
                sw.Flush()
                Throw New Exception(sw.ToString(), ex)
            End Using

        End Try
    End Sub

    Private Sub SetErrror(pmensaje As String)

        ' A blank message is ignored, so the error box stays as ClearErrror left it.
        If String.IsNullOrWhiteSpace(pmensaje) Then Exit Sub


        Me.textBoxMensajesError.Visibility = System.Windows.Visibility.Visible
        Dim myBrush As New SolidColorBrush(Colors.Orange)
        Me.textBoxMensajesError.Background = myBrush
        Me.textBoxMensajesError.Text = pmensaje
    End Sub

    Private Sub ClearErrror()
        Me.textBoxMensajesError.Text = String.Empty
        Dim myBrush As New SolidColorBrush(Colors.White)
        Me.textBoxMensajesError.Background = myBrush
        ' Hidden, not Collapsed, keeps the box's layout space, so the form does not shift when
        ' errors appear and disappear.
        Me.textBoxMensajesError.Visibility = System.Windows.Visibility.Hidden
    End Sub

#End Region ' Contructor

#Region "Commands"

#Region "NewCommandBinding (Reset)"

    Private Sub NewCommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Only the five textboxes are cleared; the SSL combo, the INI file and the stored memento
        ' are left as they are.
        Call Reset()
        e.Handled = True
    End Sub

    Private Sub Reset()
        Me.textBoxRemitenteCuentaCorreo.Clear()
        Me.textBoxRemitenteContraseña.Clear()
        Me.textBoxRemitenteNombreCompleto.Clear()

        Me.textBoxSmtpHost.Clear()
        Me.textBoxSmtpPort.Clear()
    End Sub
#End Region

#Region "HelpCommandBinding (F1)"

    Private Sub HelpCommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim message As String = "Carga los datos para poder instanciar y usar un servidor Smtp y enviar los mensajes de correo"
        Dim caption As String = "CRUD Datos servidor SMTP"
        MessageBox.Show(message, caption, MessageBoxButton.OK)

        e.Handled = True
    End Sub
#End Region

#Region "EnviarEmiliosCmd (Enviar mensaje de prueba)"

    Private Sub EnviarEmiliosCmd_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        ' Borrar mensajes de errror
        Call ClearErrror()

        ' Acción
        ButtonEnviarMensajePrueba_Accion()

        ' Acción
        e.Handled = True
    End Sub

    Private Sub EnviarEmiliosCmd_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)

        ' Estado de ejecución de acción
        e.CanExecute = BotonEnviarMasAceptarCanExecute()

        ' Acción
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Each call first clears the error box and then shows at most one message, the rule's
    ''' ErrorContent. The rule object is disposed on both return paths because both returns are
    ''' inside the Using.
    ''' </summary>
    Private Function BotonEnviarMasAceptarCanExecute() As Boolean

        ' Borrar mensajes de errror
        Call ClearErrror()

        Using ObjectValidationRule As New Dll_Wpf_Email_2022.Email.LandavelSmtpHostEntidadValidationRule
            Dim resultValidationRule As System.Windows.Controls.ValidationResult
            resultValidationRule = System.Windows.Controls.ValidationResult.ValidResult

            Dim vpuerto As Integer
            ' Port parsing mirrors ToVO. For example "587" gives 587, while "", "abc" and the
            ' overflowing "99999999999" all give 0. Whether 0 is accepted is up to the validation
            ' rule.
            If String.IsNullOrWhiteSpace(textBoxSmtpPort.Text) Then
                vpuerto = 0
            Else
                If Integer.TryParse(textBoxSmtpPort.Text, vpuerto) Then
                    ' El valor se convirtió y se almacenó correctamente
                Else
                    vpuerto = 0
                End If
            End If

            ' The rule takes account, full name, password, host and port in that order, which is
            ' not the order of the fields on the form.
            resultValidationRule = ObjectValidationRule.Validate(textBoxRemitenteCuentaCorreo.Text, textBoxRemitenteNombreCompleto.Text, textBoxRemitenteContraseña.Text, textBoxSmtpHost.Text, vpuerto)

            If Not resultValidationRule.IsValid Then

                ' Mostrar el mensaje de Error al Capturar los datos de entrada
                Call SetErrror(resultValidationRule.ErrorContent.ToString)

                Return False

            End If

            Return True

        End Using

    End Function

    ''' <summary>
    ''' Builds the client and the message from the current field values, sending from and to the
    ''' same account, then starts an asynchronous send whose result arrives later in
    ''' SendCompletedCallback.
    ''' </summary>
    Private Sub ButtonEnviarMensajePrueba_Accion()
        Dim mail As New MailMessage()

        Dim smtp As New SmtpClient()

        Dim bodyStr As String
        Dim objectUserToken As String

        smtp.Credentials = New NetworkCredential(Me.textBoxRemitenteCuentaCorreo.Text, Me.textBoxRemitenteContraseña.Text)
        smtp.Host = Me.textBoxSmtpHost.Text
        ' CType turns port text such as "587" into 587 but throws on text that is not numeric. The
        ' SSL combo text must likewise read as a Boolean, such as "True" or "False".
        smtp.Port = CType(Me.textBoxSmtpPort.Text, Integer)
        smtp.EnableSsl = CType(Me.ComboBoxSmtpEnableSsl.Text, Boolean)

        mail.To.Add(Me.textBoxRemitenteCuentaCorreo.Text)

        mail.From = New MailAddress(Me.textBoxRemitenteCuentaCorreo.Text, Me.textBoxRemitenteNombreCompleto.Text, System.Text.Encoding.UTF8)

        ' Set the subject and subject encoding.
        mail.Subject = "Mensaje de prueba de la configuración del servidor SMTP"
        mail.SubjectEncoding = System.Text.Encoding.UTF8

        Using objectSW As New StringWriter
            ' The label is left-aligned and padded to 16 characters. The date uses the current
            ' culture's full date/time pattern "F".
            objectSW.WriteLine("{0,-16} [ {1} ]", "Fecha local ", DateAndTime.Now.ToString("F", Globalization.CultureInfo.CurrentCulture))
            ' The body names the module and the class that sent it, so the received mail shows
            ' where the test came from.
            objectSW.WriteLine("Enviado desde el formulario de entrada de datos  [ {0} > {1} ]", System.Reflection.MethodBase.GetCurrentMethod().Module.Name, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)
            objectSW.WriteLine("Mensaje de prueba para comprobar que la configuración del servidor SMTP es correcta")
            objectSW.WriteLine("/Eof")
            objectSW.Flush()
            bodyStr = objectSW.ToString
        End Using

        ' Set body-related properties.
        mail.Body = bodyStr
        mail.BodyEncoding = System.Text.Encoding.UTF8
        mail.Priority = MailPriority.High
        mail.IsBodyHtml = False

        Try
            ' Handlers run in the order they are attached, so the callback reports the result
            ' before the lambda disposes the message and the client.
            AddHandler smtp.SendCompleted, AddressOf SendCompletedCallback
            ' Once the send has ended the client and the message are released.
            AddHandler smtp.SendCompleted, Sub(remitente As Object, args As AsyncCompletedEventArgs)
                                               mail.Dispose()
                                               smtp.Dispose()
                                           End Sub
            objectUserToken = "Mensaje de prueba para comprobar que la configuración del servidor SMTP es correcta"
            ' The token string travels as UserState and comes back in the callback's e.UserState,
            ' where it prefixes each message.
            smtp.SendAsync(mail, objectUserToken)
            ' This box appears as soon as SendAsync returns, when the message has only been handed
            ' to the client; the delivery outcome is shown later by the callback.
            System.Windows.MessageBox.Show("Mensaje de prueba enviado correctamente", "Éxito!", MessageBoxButton.OK)

        Catch ex As System.Net.Mail.SmtpException

            ' Only SmtpException is caught here, so other exceptions raised while starting the
            ' send pass to the command's caller.
            System.Windows.MessageBox.Show(ex.ToString, "Error!", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Being Shared, the callback cannot touch the window's fields; it reports through Debug output
    ''' and message boxes only. The Cancelled and Error checks are independent, so both branches'
    ''' conditions are tested on every completion.
    ''' </summary>
    Private Shared Sub SendCompletedCallback(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim objectUserToken As String = CType(e.UserState, String)

        If e.Cancelled Then

            Debug.WriteLine("[{0}] SendMailAsync canceled.", objectUserToken)
            System.Windows.MessageBox.Show(String.Format("[{0}] SendMailAsync canceled.", objectUserToken), "Canceled!", MessageBoxButton.OK)

        End If

        If e.Error IsNot Nothing Then

            Debug.WriteLine("[{0}] {1}", objectUserToken, e.Error.ToString())
            System.Windows.MessageBox.Show(String.Format("[{0}] {1}", objectUserToken, e.Error.ToString()), "Error!", MessageBoxButton.OK)

        Else

            Debug.WriteLine("Message sent.")
            ' On success two boxes are shown in turn, the second carrying the user token.
            System.Windows.MessageBox.Show("Message sent.", "Éxito!", MessageBoxButton.OK)
            System.Windows.MessageBox.Show(String.Format("[{0}] - Mensaje Enviado.", objectUserToken), "¡Éxito!", MessageBoxButton.OK)

        End If
    End Sub

#End Region

#Region "DatosSmtpHostGoogleLandavelCmd (Proporcionar datos a uno de los servidores Smtp"

    Private Sub DatosSmtpHostGoogleLandavelCmd_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        ' Fills every field from a new LandavelSmtpHostEntidadQuadedex; the port and SSL values
        ' are assigned to Text through implicit conversion to string.
        Dim datosSmtpHost As New LandavelSmtpHostEntidadQuadedex

        ' Cargar los datos de configuración
        Me.textBoxRemitenteCuentaCorreo.Text = datosSmtpHost.CuentaCorreo
        Me.textBoxRemitenteContraseña.Text = datosSmtpHost.SmtpContraseñaDeAccesoAlHost

        Me.textBoxRemitenteNombreCompleto.Text = datosSmtpHost.NombreMasApellidos

        Me.textBoxSmtpHost.Text = datosSmtpHost.SmtpNombreHost
        Me.textBoxSmtpPort.Text = datosSmtpHost.SmtpNumeroPuerto

        Me.ComboBoxSmtpEnableSsl.Text = datosSmtpHost.SmtpEnableSsl

        ' Acción
        e.Handled = True
    End Sub

#End Region

#Region "BotonAceptarCommandBinding (Aceptar IDialogResult True)"

    Private Sub BotonAceptarCommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        ' With DialogResult True, GuardarDatosVentanaEnIni saves the edited fields as the memento
        ' while the window is closing.
        Me.DialogResult = True

        ' close the window
        Me.Close()

        ' Acción
        e.Handled = True
    End Sub

    Private Sub BotonAceptarCommandBinding_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Accept is always enabled, unlike the send command, so data that fails validation can
        ' still be saved.
        e.CanExecute = True
        e.Handled = True
    End Sub
#End Region

#Region "BotonCancelarCommandBinding (Cancelar IDialogResult False)"

    Private Sub BotonCancelarCommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)

        ' DialogResult False makes the closing code save only the window geometry and leave the
        ' stored SMTP data unchanged.
        Me.DialogResult = False

        Me.Close()

        ' Acción
        e.Handled = True
    End Sub

    Private Sub BotonCancelarCommandBinding_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        ' Estado de ejecución de acción
        e.CanExecute = True

        ' Acción
        e.Handled = True
    End Sub
#End Region

#End Region

#Region "LandavelSmtpHostEntidad To VO / From VO"

    ''' <summary>
    ''' Builds a new entity from the fields. A port that is empty or not an integer becomes 0, as in
    ''' BotonEnviarMasAceptarCanExecute. The SSL conversion throws on text that is not True/False.
    ''' </summary>
    Public Function ToVO() As LandavelSmtpHostEntidad

        Dim smtpHostEntidad As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew
        smtpHostEntidad.CuentaCorreo = Me.textBoxRemitenteCuentaCorreo.Text
        smtpHostEntidad.SmtpContraseñaDeAccesoAlHost = Me.textBoxRemitenteContraseña.Text
        smtpHostEntidad.NombreMasApellidos = Me.textBoxRemitenteNombreCompleto.Text
        smtpHostEntidad.SmtpNombreHost = Me.textBoxSmtpHost.Text
        Dim vpuerto As Integer
        Integer.TryParse(Me.textBoxSmtpPort.Text, vpuerto)
        smtpHostEntidad.SmtpNumeroPuerto = vpuerto
        smtpHostEntidad.SmtpEnableSsl = CType(Me.ComboBoxSmtpEnableSsl.Text, Boolean)

        Return smtpHostEntidad
    End Function

    ''' <summary>
    ''' The integer port and Boolean SSL flag become text, so 587 gives "587" and True gives "True".
    ''' These are the forms ToVO reads back, so the two methods round-trip the data.
    ''' </summary>
    Public Sub FromVO(paramSmtpHostEntidad As LandavelSmtpHostEntidad)
        Me.textBoxRemitenteCuentaCorreo.Text = paramSmtpHostEntidad.CuentaCorreo
        Me.textBoxRemitenteContraseña.Text = paramSmtpHostEntidad.SmtpContraseñaDeAccesoAlHost
        Me.textBoxRemitenteNombreCompleto.Text = paramSmtpHostEntidad.NombreMasApellidos
        Me.textBoxSmtpHost.Text = paramSmtpHostEntidad.SmtpNombreHost
        Me.textBoxSmtpPort.Text = paramSmtpHostEntidad.SmtpNumeroPuerto
        Me.ComboBoxSmtpEnableSsl.Text = paramSmtpHostEntidad.SmtpEnableSsl
    End Sub

#End Region ' LandavelSmtpHostEntidad To VO / From VO

End Class
