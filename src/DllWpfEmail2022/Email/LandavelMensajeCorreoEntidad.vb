Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Text
Namespace Email


Public Class LandavelMensajeCorreoEntidad
    Implements IDisposable
    Private campoDisposedValue As Boolean
#Region "  Constructor "
    '
    '   Preferible crear un objeto de la siguiente manera:
    '   
    '       Dim misDestinatarios as landavelMensajeCorreoEntidad 
    '       misDestinatarios = landavelMensajeCorreoEntidad.CreateNew()
    '
    '   A través del método  Shared (CreateNew) se está llamando a la rutina "New()"
    '   (EL constructor), pero lo interesante es que así ya se le están inicializando
    '   las colecciones y los objetos internos.
    '
    '   Si creamos el objeto normal asl: Dim misDestinatarios as new landavelMensajeCorreoEntidad 
    '   Lo más normal es que luego pete en tiempo de ejecución porque hay propiedades
    '   que tiene el valor [Nothing]
    '
#End Region


#Region "Desarrollo de todos los posibles Destinatarios, Remitentes "


    ''' <summary>
    '''  Colección (mejor que un Array) con los destinatarios del mensaje electrónico 
    ''' </summary>
    ''' <value>Colección de direcciones TO de correo electrónico</value>
    ''' <returns>Colección de direcciones TO de correo electrónico</returns>
    ''' <remarks></remarks>
    Public Property [To] As MailAddressCollection

    ''' <summary>
    '''  Método para guardar en de un destinatario del mensaje electrónico, luego se añade
    '''  a la colección [Destinatarios : Public Property [To] As MailAddressCollection ]
    ''' </summary>
    ''' <param name="paramDestinatario"> Objeto en el que va la persona a la que enviamos el correo electrónico</param>
    Public Sub AddTo(paramDestinatario As MailAddress)

        ' Stores a new MailAddress built from Address and DisplayName, not the caller's instance.
        ' A Nothing argument throws NullReferenceException.
        Me.[To].Add(New MailAddress(paramDestinatario.Address, paramDestinatario.DisplayName))

    End Sub


    ''' <summary>
    '''  Método para guardar en de un destinatario TO del mensaje electrónico
    '''  a la colección [Destinatarios : Public Property [To] As MailAddressCollection ]
    ''' </summary>
    ''' <param name="paramDestinatario"> Objeto en el que va la persona a la que enviamos el correo electrónico</param>
    Public Sub AddTo(paramDestinatario As LandavelMailAddressEntidad)

        ' Builds the MailAddress directly instead of through GetMailAddress. A blank CuentaCorreo
        ' therefore fails with the MailAddress constructor's own exception rather than the
        ' ArgumentException the other overloads give. An empty name gives an entry without display
        ' name.
        Me.[To].Add(New MailAddress(paramDestinatario.CuentaCorreo,
                                    paramDestinatario.NombreMasApellidos,
                                    paramDestinatario.DisplayNameEncoding))

    End Sub


    ''' <summary>
    ''' LandavelMailAddressEntidad only splits the account and does not check it. An invalid address
    ''' makes the MailAddress constructor throw FormatException, and nothing is added.
    ''' </summary>
    Public Sub AddTo(paramCuentaCorreo As String, paramNombreCompleto As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, paramNombreCompleto)

        Me.[To].Add(New MailAddress(valt.CuentaCorreo, valt.NombreMasApellidos, valt.DisplayNameEncoding))
    End Sub

    Public Sub AddTo(paramCuentaCorreo As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, String.Empty)

        Me.[To].Add(New MailAddress(valt.CuentaCorreo, valt.NombreMasApellidos, valt.DisplayNameEncoding))
    End Sub


    ''' <summary>
    '''  Dirección de correo electrónico del que  envia el mensaje electrónico.
    ''' </summary>
    ''' <value>objeto MailAddress</value>
    ''' <returns>objeto MailAddress</returns>
    ''' <remarks></remarks>
    Public Property From As MailAddress

    ''' <summary>
    ''' From holds a single address, so each AddFrom call replaces the previous one. This overload
    ''' keeps the caller's instance as given, including Nothing, which only the validation rule
    ''' reports.
    ''' </summary>
    Public Sub AddFrom(paramDestinatario As MailAddress)
        From = paramDestinatario
    End Sub

    Public Sub AddFrom(paramDireccionCorreo As LandavelMailAddressEntidad)
        From = paramDireccionCorreo.GetMailAddress
    End Sub

    Public Sub AddFrom(paramCuentaCorreo As String, paramNombreCompleto As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, paramNombreCompleto)

        AddFrom(valt)
    End Sub

    Public Sub AddFrom(paramCuentaCorreo As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, String.Empty)

        AddFrom(valt)
    End Sub

    ''' <summary>
    '''  Colección (mejor que un Array) con los destinatarios del mensaje electrónico pero copia oculta
    '''   [BCC] cada destinatario no puede ver quiénes son los demás destinatarios
    ''' </summary>
    ''' <value>Colección de direcciones TO de correo electrónico en copia oculta</value>
    ''' <returns>Colección de direcciones TO de correo electrónico con copia oculta</returns>
    ''' <remarks></remarks>
    Public Property Bcc As MailAddressCollection

    ''' <summary>
    '''  Método para guardar en de un destinatario BCC del mensaje electrónico
    '''  a la colección [Bcc : Public Property [Bcc] As MailAddressCollection ]
    ''' </summary>
    ''' <param name="paramDestinatario"> Objeto MailAddressCollection en el que va la persona a la que enviamos el correo electrónico</param>
    Public Sub AddBcc(paramDestinatario As MailAddress)

        Me.Bcc.Add(New MailAddress(paramDestinatario.Address, paramDestinatario.DisplayName))

    End Sub


    ''' <summary>
    ''' Goes through GetMailAddress, so a blank account throws ArgumentException and a blank name
    ''' yields an address-only entry.
    ''' </summary>
    Public Sub AddBcc(paramDestinatario As LandavelMailAddressEntidad)
        Me.Bcc.Add(paramDestinatario.GetMailAddress)
    End Sub


    Public Sub AddBcc(paramCuentaCorreo As String, paramNombreCompleto As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, paramNombreCompleto)

        AddBcc(valt)

    End Sub

    Public Sub AddBcc(paramCuentaCorreo As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, String.Empty)

        AddBcc(valt)

    End Sub


    ''' <summary>
    '''  Colección (mejor que un Array) con los destinatarios que en el mensaje de correo electrónico aparecen 
    '''  que los demás destinatarios (el correo lo reciben todos los destinatarios) 
    '''   [CC], cada uno de los destinatarios sabe que su dirección y los nombres de las demás direcciones
    '''  electrónicas. Lo pongo con carácter informativo.
    ''' </summary>
    ''' <value>Colección de direcciones TO de correo electrónico en copia oculta</value>
    ''' <returns>Colección de direcciones TO de correo electrónico con copia oculta</returns>
    ''' <remarks></remarks>
    Public Property CC As MailAddressCollection

    ''' <summary>
    '''  Método para guardar en de un destinatario CC del mensaje electrónico
    '''  a la colección [CC : Public Property [CC] As MailAddressCollection ]
    ''' </summary>
    ''' <param name="paramDestinatario"> Objeto MailAddressCollection en el que va la persona a la que enviamos el correo electrónico</param>
    Public Sub AddCC(paramDestinatario As MailAddress)

        Me.CC.Add(New MailAddress(paramDestinatario.Address, paramDestinatario.DisplayName))

    End Sub


    Public Sub AddCC(paramDestinatario As LandavelMailAddressEntidad)
        Me.CC.Add(paramDestinatario.GetMailAddress)
    End Sub


    Public Sub AddCC(paramCuentaCorreo As String, paramNombreCompleto As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, paramNombreCompleto)

        AddCC(valt)
    End Sub

    Public Sub AddCC(paramCuentaCorreo As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, String.Empty)

        AddCC(valt)
    End Sub


#End Region

    Public Property Subject As String

    Public Property SubjectEncoding As Encoding

    Public Property Body As String
    Public Property BodyEncoding As Encoding

    Public Property IsBodyHtml As Boolean

    ''' <summary>
    ''' Obtiene o establece un valor para indicar la prioridad del mensaje de correo
    '''  electrónico.
    ''' </summary>
    Public Property Priority As MailPriority

#Region "  Colección con los Archivos Adjuntos a enviar "
    ''' <summary>
    ''' Friend, so only code in this assembly can read the attachments; the list is Nothing only
    ''' after Dispose.
    ''' </summary>
    Friend Property MesajesAdjuntosColeccion As Collection(Of LandavelAdjuntoMensaje)

    Public Sub AddAttachments(paramNombreFicheroAdjuntoFI As System.IO.FileInfo)
        Dim valt As LandavelAdjuntoMensaje = New LandavelAdjuntoMensaje(paramNombreFicheroAdjuntoFI)

        Me.MesajesAdjuntosColeccion.Add(valt)
    End Sub

    ''' <summary>
    ''' Stores the caller's instance; this message disposes it in its own Dispose.
    ''' </summary>
    Public Sub AddAttachments(paramMensajeAttachment As LandavelAdjuntoMensaje)

        Me.MesajesAdjuntosColeccion.Add(paramMensajeAttachment)
    End Sub


#End Region


    ''' <summary>
    ''' Obtiene la Colección de objetos MailAddress  de MailAddress  de corre-e.s para 
    ''' respuestas del mensaje de correo electrónico.
    '''  
    ''' </summary>
    ''' 
    ''' <value></value>
    ''' <returns> Colección de objetos MailAddress  de MailAddress  de corre-e.s para 
    ''' respuestas del mensaje de correo electrónico.
    '''  
    ''' </returns>
    ''' <remarks>La propiedad ReplyToList
    '''  devuelve la Colección de MailAddress  de dirección de correo electrónico para 
    ''' respuestas del mensaje de correo electrónico.
    ''' Se puede agregar una nueva dirección MailAddress , Si la expresión utilizada para esta propiedad devuelve null  , debe establecer esta propiedad 
    ''' en la colección antes de agrear cualquier dirección MailAddress . Puede modificar los elementos de la colección.
    ''' </remarks>
    Public Property ReplyToList As MailAddressCollection

    ''' <summary>
    ''' ReplyToList must not be Nothing here; it becomes Nothing only after Dispose.
    ''' </summary>
    Public Sub AddReply(paramDestinatario As MailAddress)

        Me.ReplyToList.Add(New MailAddress(paramDestinatario.Address, paramDestinatario.DisplayName))

    End Sub

    Public Sub AddReply(paramDestinatario As LandavelMailAddressEntidad)
        Me.ReplyToList.Add(paramDestinatario.GetMailAddress)
    End Sub


    Public Sub AddReply(paramCuentaCorreo As String, paramNombreCompleto As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, paramNombreCompleto)

        AddReply(valt)
    End Sub

    Public Sub AddReply(paramCuentaCorreo As String)

        Dim valt As LandavelMailAddressEntidad = New LandavelMailAddressEntidad(paramCuentaCorreo, String.Empty)

        AddReply(valt)

    End Sub

    ''' <summary>
    ''' Protected, so outside code must use CreateNew or the copy constructor. Every list starts
    ''' empty and not Nothing, which all Add methods rely on. Subject and body default to UTF-8
    ''' plain text with Normal priority, and From stays Nothing until an AddFrom call.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        '   #Region "Desarrollo de todos los posibles Destinatarios, Remitentes "
        Me.[To] = New MailAddressCollection
        Me.Bcc = New MailAddressCollection
        Me.CC = New MailAddressCollection
        '   #End Region

        Me.Subject = String.Empty
        Me.SubjectEncoding = Encoding.UTF8

        Me.Body = String.Empty
        Me.BodyEncoding = Encoding.UTF8
        Me.IsBodyHtml = False
        Me.Priority = MailPriority.Normal

        Me.MesajesAdjuntosColeccion = New Collection(Of LandavelAdjuntoMensaje)
        Me.ReplyToList = New MailAddressCollection

    End Sub

    Public Shared Function CreateNew() As LandavelMensajeCorreoEntidad
        Return New LandavelMensajeCorreoEntidad()
    End Function


    ''' <summary>
    ''' Copy constructor. Each address is rebuilt from its Address and DisplayName, and each
    ''' attachment is rebuilt from its file. The copy therefore shares no list items with the
    ''' source, and disposing one message does not dispose the other's attachments. Encodings are
    ''' the same instances. The source must not be Nothing, must not be disposed, and must have a
    ''' From; otherwise the reads below throw NullReferenceException.
    ''' </summary>
    Public Sub New(paramMensajeCorreoEntidad As LandavelMensajeCorreoEntidad)
        MyBase.New()

        Me.[To] = New MailAddressCollection
        Me.Bcc = New MailAddressCollection
        Me.CC = New MailAddressCollection

        Me.Subject = String.Empty
        Me.SubjectEncoding = Encoding.UTF8

        Me.Body = String.Empty
        Me.BodyEncoding = Encoding.UTF8
        Me.IsBodyHtml = False
        Me.Priority = MailPriority.Normal

        Me.MesajesAdjuntosColeccion = New Collection(Of LandavelAdjuntoMensaje)
        Me.ReplyToList = New MailAddressCollection

        '   #Region "Desarrollo de todos los posibles Destinatarios, Remitentes "

        If Me.[To] Is Nothing Then
            Me.[To] = New MailAddressCollection
        End If
        For Each LaCajaActual As MailAddress In paramMensajeCorreoEntidad.To
            Me.[To].Add(New MailAddress(LaCajaActual.Address, LaCajaActual.DisplayName))
        Next

        '   Obtengo una instancia del objeto MailAddress que está guardo en el Objeto  paramMensajeCorreoEntidad 
        '       ahora se lo estoy copiado a este objeto
        Me.From = New MailAddress(paramMensajeCorreoEntidad.From.Address, paramMensajeCorreoEntidad.From.DisplayName)


        If Me.Bcc Is Nothing Then
            Me.Bcc = New MailAddressCollection
        End If
        For Each LaCajaActual As MailAddress In paramMensajeCorreoEntidad.Bcc
            Me.Bcc.Add(New MailAddress(LaCajaActual.Address, LaCajaActual.DisplayName))
        Next

        If Me.CC Is Nothing Then
            Me.CC = New MailAddressCollection
        End If

        For Each LaCajaActual As MailAddress In paramMensajeCorreoEntidad.CC
            Me.CC.Add(New MailAddress(LaCajaActual.Address, LaCajaActual.DisplayName))
        Next


        Me.Subject = paramMensajeCorreoEntidad.Subject
        Me.SubjectEncoding = paramMensajeCorreoEntidad.SubjectEncoding

        Me.Body = paramMensajeCorreoEntidad.Body
        Me.BodyEncoding = paramMensajeCorreoEntidad.BodyEncoding

        Me.IsBodyHtml = paramMensajeCorreoEntidad.IsBodyHtml
        Me.Priority = paramMensajeCorreoEntidad.Priority

#Region "  Colección con los Archivos Adjuntos a enviar "

        If Me.MesajesAdjuntosColeccion Is Nothing Then
            Me.MesajesAdjuntosColeccion = New Collection(Of LandavelAdjuntoMensaje)
        End If

        For Each LaCajaActual As LandavelAdjuntoMensaje In paramMensajeCorreoEntidad.MesajesAdjuntosColeccion
            Me.MesajesAdjuntosColeccion.Add(
                    New LandavelAdjuntoMensaje(LaCajaActual.NombreFicheroAdjuntoFI))
        Next


#End Region

        If Me.ReplyToList Is Nothing Then
            Me.ReplyToList = New MailAddressCollection
        End If

        For Each LaCajaActual As MailAddress In paramMensajeCorreoEntidad.ReplyToList
            Me.ReplyToList.Add(New MailAddress(LaCajaActual.Address, LaCajaActual.DisplayName))
        Next

    End Sub


#Region "IDisposable Support"

    ' Determina si el método Dispose ha sido invocado.
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    ''' <summary>
    ''' The lists and attachments are released only when this is called with True, while the
    ''' single-value properties are reset on both paths. The flag is set first, so a second call
    ''' does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        If Not Me.campoDisposedValue Then
            Me.campoDisposedValue = True

            If paramQuienMeLLama Then

#Region "   Liberar objetos."

                If Not Me.To Is Nothing Then   ' Liberar posibles objetos auxiliares.
                    Me.To.Clear()
                    Me.To = Nothing
                End If

                If Not Me.Bcc Is Nothing Then   ' Liberar posibles objetos auxiliares.
                    Me.Bcc.Clear()
                    Me.Bcc = Nothing
                End If

                If Not Me.CC Is Nothing Then   ' Liberar posibles objetos auxiliares.
                    Me.CC.Clear()
                    Me.CC = Nothing
                End If

                If Not Me.MesajesAdjuntosColeccion Is Nothing Then   ' Liberar posibles objetos auxiliares.
                    If Me.MesajesAdjuntosColeccion.Count > 0 Then
                        ' Each attachment is disposed here, including instances handed in through
                        ' AddAttachments(LandavelAdjuntoMensaje). Those objects must not be used
                        ' elsewhere after this message is disposed.
                        For Each elemento As LandavelAdjuntoMensaje In Me.MesajesAdjuntosColeccion
                            elemento.Dispose()
                        Next
                    End If

                    Me.MesajesAdjuntosColeccion = Nothing
                End If

                If Not Me.ReplyToList Is Nothing Then   ' Liberar posibles objetos auxiliares.
                    Me.ReplyToList.Clear()
                    Me.ReplyToList = Nothing
                End If


#End Region
            End If


            ' From here on every Add method throws NullReferenceException, because the lists are
            ' Nothing. The validation rule then reports the missing To and From.
            Me.From = Nothing
            Me.Subject = Nothing
            Me.SubjectEncoding = Nothing
            Me.Body = Nothing
            Me.BodyEncoding = Nothing
            Me.IsBodyHtml = False
            Me.Priority = MailPriority.Normal

        End If

    End Sub


    ' Visual Basic agrega este código para implementar correctamente el patrón descartable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Ponga el código de limpieza en Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
