Imports System.Net.Mail
Imports System.Net.Mime
Imports Dll_Wpf_UC_Libreria_2020.Util.Net.Mime

Namespace Email
  ''' <summary>
  ''' Clase con propiedades que nos permiten almacenar datos de los adjuntos que 
  ''' mandamos juntos al mensaje de correo.
  ''' Los ficheros adjuntos, vienen todos en un directorio y se llaman a través de
  ''' una colección que los contine de tipo System.IO.Fileinfo, pero debido a que 
  ''' se trabaja con servidores SMTP contra los que se tienen varias implementaciones,
  ''' necesitamos esta pequeña clase para meter algún cambio en el nombre de un
  '''  fichero si vemos que el servidor se atraganta con algun caracter especial
  '''   o bien el de finción, o cualquier otra problemática
  ''' </summary>
  Public Class LandavelAdjuntoMensaje
    Implements IDisposable

#Region "Propiedades"

#Region "Miembros de IDisposable"

    ''' <summary>
    ''' Variable de estado pablica de clase 
    ''' </summary>
    Private campoDisposedValue As Boolean
    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return campoDisposedValue
      End Get
    End Property

#End Region 'Miembros de IDisposable

#Region "Variables privadas"

    Private campoNombreFicheroAdjuntoFI As IO.FileInfo = Nothing

#End Region 'Variables privadas

#Region "Properties"

    Public ReadOnly Property NombreFicheroAdjuntoFI As System.IO.FileInfo
      Get
        Return campoNombreFicheroAdjuntoFI
      End Get
    End Property

    ''' <summary>
    ''' Each read builds a new Attachment on the file at FullName. The caller owns it and must
    ''' dispose it, or the MailMessage it is added to.
    ''' </summary>
    Public ReadOnly Property GetMailAttachment As Attachment
      Get

        Dim cadTipoMIMEConversor As String
        Using miMime As New InternetMimeType

          Dim listaResultadoBusqueda As New List(
                Of MimeTypeVO)

          ' Extension includes the leading dot, as in ".pdf", and is empty for a file without one.
          Dim cadenaExten As String = NombreFicheroAdjuntoFI.Extension
          listaResultadoBusqueda = miMime.BuscarTipoMimeInventado(cadenaExten)

          ' With no match the generic binary type is used. With several matches the first one
          ' wins.
          If (listaResultadoBusqueda.Count = 0) Then
            cadTipoMIMEConversor = "application/octet-stream"
          Else
            cadTipoMIMEConversor = listaResultadoBusqueda(0).CadenaMime
          End If

        End Using


        ' A missing or unreadable file throws here, before any ContentDisposition data is read.
        Dim aux As New Attachment(NombreFicheroAdjuntoFI.FullName, cadTipoMIMEConversor)

        'Datos del ContentDisposition para el tema visual de como mostrar el adjunto
        With aux.ContentDisposition
          .CreationDate = NombreFicheroAdjuntoFI.CreationTime
          .ModificationDate = NombreFicheroAdjuntoFI.LastWriteTime
          .ReadDate = NombreFicheroAdjuntoFI.LastAccessTime
          ' Name has no directory part, so the recipient sees only the file name.
          .FileName = NombreFicheroAdjuntoFI.Name
          .Size = NombreFicheroAdjuntoFI.Length
          .DispositionType = DispositionTypeNames.Attachment
          .Inline = False
        End With

        Return aux
      End Get
    End Property

#End Region 'Properties

#End Region 'Propiedades

#Region "Constroctor"

    ''' <summary>
    ''' The FileInfo must not be Nothing. It is not checked here, so GetMailAttachment would fail on
    ''' first use.
    ''' </summary>
    Public Sub New(paramNombreFicheroAdjuntoOriginalFI As IO.FileInfo)
      campoNombreFicheroAdjuntoFI = paramNombreFicheroAdjuntoOriginalFI
    End Sub

#End Region 'Constroctor

#Region "Métodos"

#Region "Miembros de IDisposable"

    ''' <summary>
    ''' Libera recursos
    ''' </summary>
    ''' <param name="paramQuienMeLLama">Hay que distinguir desde donde se llama, ya que la llamada puede realizarse:
    ''' desde el usuario (paramQuienMeLLama=true) o desde el recolector de basura del sistema 
    ''' (paramQuienMeLLama=false). En las llamadas desde el recolector de basura (finalizador)
    ''' no debemos acceder a ningún objeto de forma segura, ya que el orden de finalización de estos en el GC 
    ''' no esta definido, por eso se comprueba si se ha llamado desde allí para no tocar nada.
    ''' Para saber mas: https://msdn.microsoft.com/es-es/library/ms244737(v=vs.90).aspx </param>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
      ' The flag is set first, so a second call does nothing. Only the reference is dropped and
      ' the file on disk is untouched. GetMailAttachment fails afterwards.
      If Not Me.campoDisposedValue Then
        Me.campoDisposedValue = True
        'Liberación de recursos gestionados.
        If paramQuienMeLLama Then
          If (Me.campoNombreFicheroAdjuntoFI IsNot Nothing) Then
            Me.campoNombreFicheroAdjuntoFI = Nothing
          End If
        End If

        'Liberación de recursos no gestionados.
      End If
    End Sub

    ''' <summary>
    ''' Este código se agrega para implementar correctamente el modelo descartable.
    ''' Cambiar esta descripción en la sección se usuario y escribir el código de limpieza en el método Dispose(paramQuienMeLlama As Boolean) siguiente.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      ' No cambie este código. Coloque el código de limpieza en el método Dispose(paramQuienMeLlama As Boolean).
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region 'Miembros de IDisposable

#End Region 'Métodos

  End Class
End Namespace
