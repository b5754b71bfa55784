Imports System.IO
Imports System.Text
Imports Dll_Wpf_Email_2022.Email
Imports Dll_Wpf_UC_Libreria_2020.Util.Ini
Imports MimeKit
Imports netDumbster.smtp
Imports Xunit

''' <summary>
''' Checks the email library end to end: SMTP data storage, the shared ini file, sending through a
''' local test server, address splitting and the empty check.
''' </summary>
Public Class EmailTests
    <Fact>
    Public Sub DatosSmtp_SaveMementoYLoadMemento_DevuelvenLosSeisValores()
        ' Written by one entity and read by a fresh one, so the six values must come back from
        ' storage and not from memory.
        Using guardada As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
            guardada.CuentaCorreo = "remitente@dominio.es"
            guardada.NombreMasApellidos = "Remitente De Prueba"
            guardada.SmtpContraseñaDeAccesoAlHost = "secreta"
            guardada.SmtpNombreHost = "smtp.dominio.es"
            ' Port 2525 and SSL False differ from the defaults 587 and True used in the next test,
            ' so a read that fell back to a default would fail.
            guardada.SmtpNumeroPuerto = 2525
            guardada.SmtpEnableSsl = False
            guardada.SaveMemento()
        End Using

        Using leida As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
            leida.LoadMemento()
            Assert.Equal("remitente@dominio.es", leida.CuentaCorreo)
            Assert.Equal("Remitente De Prueba", leida.NombreMasApellidos)
            Assert.Equal("secreta", leida.SmtpContraseñaDeAccesoAlHost)
            Assert.Equal("smtp.dominio.es", leida.SmtpNombreHost)
            Assert.Equal(2525, leida.SmtpNumeroPuerto)
            Assert.False(leida.SmtpEnableSsl)
        End Using
    End Sub

    <Fact>
    Public Sub IniFile_DosObjetosSobreUnFichero_ConservanAmbasEscrituras_YGetDaSuDefecto()
        ' A unique name per run keeps the test from reading a file left by an earlier run.
        Dim nombre As String = $"prueba_{Guid.NewGuid():N}"
        ' Two objects on the same file: each write must survive the other's and be visible from
        ' either object.
        Using ventana As New IniFile(nombre), smtp As New IniFile(nombre)
            ventana.WriteValue("WindowSMTP", "Left", 12.5)
            smtp.WriteValue("LandavelSmtpHostEntidad", "SmtpNumeroPuerto", 2525)
            ventana.WriteValue("WindowSMTP", "WindowState", "Normal")
            ' Only ventana is flushed, yet the port written through smtp must still be read back
            ' through ventana.
            ventana.Flush()

            Assert.Equal(12.5, smtp.GetDouble("WindowSMTP", "Left", 0))
            Assert.Equal(2525, ventana.GetInt32("LandavelSmtpHostEntidad", "SmtpNumeroPuerto", 587))
            ' "Normal" is not a number, so the default 3 comes back.
            Assert.Equal(3, ventana.GetInt32("WindowSMTP", "WindowState", 3))
            ' SmtpEnableSsl was never written, so the default True is returned.
            Assert.True(smtp.GetBoolean("LandavelSmtpHostEntidad", "SmtpEnableSsl", True))
        End Using
    End Sub

    <Fact>
    Public Sub Mensaje_LlegaAlServidorConSuAsuntoCuerpoYAdjuntos()
        Dim carpeta As DirectoryInfo = Directory.CreateTempSubdirectory()
        Dim pdf As String = Path.Combine(carpeta.FullName, "informe.pdf")
        Dim desconocido As String = Path.Combine(carpeta.FullName, "datos.qqq")
        File.WriteAllText(pdf, "%PDF-1.4")
        File.WriteAllText(desconocido, "datos")

        ' The test server chooses its own port, and the host data then takes it from
        ' Configuration.Port.
        Using servidor As SimpleSmtpServer = SimpleSmtpServer.Start()
            Dim entidad As LandavelMensajeCorreoEntidad = LandavelMensajeCorreoEntidad.CreateNew()
            entidad.AddFrom("remitente@dominio.es", "Remitente De Prueba")
            entidad.AddTo("destinatario@dominio.es")
            entidad.Subject = "Fichero [1] de [1]"
            entidad.Body = "Cuerpo del mensaje"
            entidad.AddAttachments(New FileInfo(pdf))
            entidad.AddAttachments(New FileInfo(desconocido))

            Dim hostEntidad As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
            hostEntidad.SmtpNombreHost = "localhost"
            hostEntidad.SmtpNumeroPuerto = servidor.Configuration.Port
            hostEntidad.SmtpEnableSsl = False

            ' Client and message are disposed before the received data is read.
            Using host As New LandavelSmtpHost(hostEntidad), mensaje As New LandavelMensajeCorreo(entidad)
                Using cliente = host.GetSmtpClient, correo = mensaje.GetMailMessage
                    cliente.Send(correo)
                End Using
            End Using

            ' The raw data the server got is parsed with MimeKit to check what really went over
            ' the wire.
            Dim recibido As MimeMessage = MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(servidor.ReceivedEmail.Single().Data)))
            Assert.Equal("Fichero [1] de [1]", recibido.Subject)
            Assert.Contains("Cuerpo del mensaje", recibido.TextBody)
            ' ToDictionary throws on a repeated file name, so each attachment must arrive exactly
            ' once.
            Dim tipos = recibido.Attachments.OfType(Of MimePart).ToDictionary(Function(a) a.FileName, Function(a) a.ContentType.MimeType)
            Assert.Equal("application/pdf", tipos("informe.pdf"))
            ' The .qqq extension has no known type, so it is expected as application/octet-stream,
            ' while .pdf gets application/pdf.
            Assert.Equal("application/octet-stream", tipos("datos.qqq"))
        End Using
    End Sub

    <Fact>
    Public Sub Direccion_SeSeparaEnLaPrimeraArroba_YToStringTieneDosFormas()
        Dim conNombre As New LandavelMailAddressEntidad("ana@correo@dominio.es", "Ana Pérez")
        Assert.Equal("ana", conNombre.User)
        Assert.Equal("correo@dominio.es", conNombre.Host)
        Assert.Equal("""Ana Pérez"" <ana@correo@dominio.es>", conNombre.ToString())

        ' Without an at sign both parts are empty, and ToString gives only the bracketed address.
        Dim sinArroba As New LandavelMailAddressEntidad("sin-arroba")
        Assert.Equal(String.Empty, sinArroba.User)
        Assert.Equal(String.Empty, sinArroba.Host)
        Assert.Equal("<sin-arroba>", sinArroba.ToString())
    End Sub

    <Fact>
    Public Sub DatosSmtp_IsEmpty_SiFaltaUnDatoOElPuertoNoEsPositivo()
        Dim datos As LandavelSmtpHostEntidad = LandavelSmtpHostEntidad.CreateNew()
        ' A new entity is empty; after FromVO with all six values it is not; port 0 makes it empty
        ' again.
        Assert.True(datos.IsEmpty())
        datos.FromVO(LandavelSmtpHostEntidad.Create("remitente@dominio.es", "Remitente", "secreta", "smtp.dominio.es", 587, True))
        Assert.False(datos.IsEmpty())
        datos.SmtpNumeroPuerto = 0
        Assert.True(datos.IsEmpty())
    End Sub
End Class
