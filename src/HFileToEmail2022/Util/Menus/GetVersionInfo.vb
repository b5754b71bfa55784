Imports System
Imports System.Reflection
Imports System.IO

Namespace Util.Menus
''' <summary>
''' Title, version and date texts are computed once at construction; Dispose sets them to Nothing.
''' </summary>
<System.Serializable()>
Public Class GetVersionInfo
    Implements IDisposable

#Region "Public Properties"
    ''' <summary>
    '''   texto que aparecerá en los [TITLE] 
    '''   Esta propiedad se inicializa 
    '''      a) al construir está clase, o 
    '''      b) al llamar a la función [CalculosNew]
    '''    Si no inicializamos esta propiedad
    '''    se cojera como Titulo el nombre de la aplicación
    ''' </summary>
    ''' <returns>Título que aparecerá en los [TITLE] de nuestra aplicación</returns>
    Public ReadOnly Property TituloVentana As String = String.Empty

    ''' <summary>Nombre de nuestro ensamblado</summary>
    ''' <returns>Nombre de nuestro ensamblado</returns>
    Public ReadOnly Property NombreEnsamblado As String = String.Empty

    ''' <summary>
    '''   Devuelve una cadena con el texto 
    '''     [Versión: 3.4]
    ''' </summary>
    ''' <returns>Cadena con el formato  de dos cifras [Versión: 3.4]</returns>
    Public ReadOnly Property VersionDosCifras As String = String.Empty


    ''' <summary>
    '''    Última fecha de compilación
    '''    sino tenemos el atributo [FechaCompilacion]
    '''     devuelve [Instalada] 
    '''        y la fecha de creación de nuestro ensamblado
    ''' </summary>
    Public ReadOnly Property FechaCompilacion As String = String.Empty

#End Region

#Region "Private Properties"


#End Region

#Region "Constructores"
    Public Sub New()
        CalculosNew(String.Empty)
    End Sub

    Public Sub New(ByVal tituloVentana As String)
        CalculosNew(tituloVentana)
    End Sub

    ''' <summary>
    ''' Inicializa todas las propiedades de nuestra clase
    ''' </summary>
    Private Sub CalculosNew(ByVal tituloVentana As String)
        ' GetEntryAssembly gives the launched program, while the version below comes from the
        ' assembly holding this class; the two differ when this class lives in a library.
        Dim ensamblado As Assembly = Reflection.Assembly.GetEntryAssembly()
        Dim fi As New FileInfo(ensamblado.Location)

        _NombreEnsamblado = Path.GetFileNameWithoutExtension(fi.Name)
        Dim versionEnsamblado As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version 'major, minor, build and revision.

        ' An empty or whitespace title falls back to the assembly file name without extension.
        If String.IsNullOrWhiteSpace(tituloVentana) Then
            _TituloVentana = NombreEnsamblado
        Else
            _TituloVentana = tituloVentana
        End If


        'Solo pongo fecha de Instalación sino tenemos el atributo,
        'Aunque con toda probabÌlidad nunca esté instalada la aplicación
        Dim fecha As DateTime = DateTime.Now
        ' The executable's creation time is used, in local time like the fallback; if the file
        ' is missing, the local current time remains.
        If File.Exists(fi.FullName) Then
            fecha = File.GetCreationTime(fi.FullName)
        End If

        ' The format pads each field to two digits, so month 3 prints as 03; the text ends with a
        ' space.
        _FechaCompilacion = String.Format("Instalada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ", fecha.Year,
                                          fecha.Month, fecha.Day, fecha.Hour,
                                          fecha.Minute)

        ' When the attribute is present its date replaces the file date and the prefix becomes
        ' Compilada.
        If Attribute.IsDefined(ensamblado, GetType(FechaCompilacionAttribute)) Then
            Dim tmpat As Attribute = Attribute.GetCustomAttribute(ensamblado, GetType(FechaCompilacionAttribute))
            If tmpat IsNot Nothing And TypeOf tmpat Is FechaCompilacionAttribute Then
                Dim fca As FechaCompilacionAttribute = CType(tmpat, FechaCompilacionAttribute)

                fecha = fca.FechaDeCompilacion
                _FechaCompilacion = String.Format("Compilada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ", fecha.Year,
                                                  fecha.Month, fecha.Day, fecha.Hour,
                                                  fecha.Minute)
            End If
        End If

        _VersionDosCifras = String.Format("Versión: {0}.{1}", versionEnsamblado.Major, versionEnsamblado.Minor)
    End Sub

#End Region

    ''' <summary>
    ''' Devuelve la cadena:
    '''    [Presentador de Diapositivas - Versión: 4.3 - Compilada: 2010/11/01 T 16:39]
    ''' </summary>
    Public ReadOnly Property GetNombreVersionFechaCompilacion As String
        Get
            ' Parts joined with " - "; FechaCompilacion already ends with a space.
            Return String.Format("{0} - {1} - {2}", TituloVentana, VersionDosCifras, FechaCompilacion)
        End Get
    End Property

    ''' <summary>
    ''' Devuelve la cadena:
    '''    [Versión: 4.3 - Compilada: 2010/11/01 T 16:39]
    ''' </summary>
    Public ReadOnly Property GetVersionFechaCompilacion As String
        Get
            Return String.Format("{0} - {1}", VersionDosCifras, FechaCompilacion)
        End Get
    End Property

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' Detectar llamadas redundantes

    ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' After Dispose every text property returns Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            Me._disposedValue = True

            If disposing Then
            End If

            _FechaCompilacion = Nothing
            _NombreEnsamblado = Nothing
            _TituloVentana = Nothing
            _VersionDosCifras = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' No finalizer is declared here; the call keeps the standard dispose pattern for derived
        ' classes.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
