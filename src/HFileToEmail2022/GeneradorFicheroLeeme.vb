''' <summary>
''' Builds a fixed Spanish readme text telling the recipient how to rebuild emailed files (rename
''' the recovery TXT to BAT, extract the ZIPs, run the BAT files) and writes it as _leeme.txt into
''' the folder given at construction. ToInformeLeeme only produces the text; GrabarFicheroLeeme
''' calls it, checks the folder and hands the text to FileSaveTxtCqs2021 for the disk write. The
''' folder is the only state: the public constructor or Create sets it, CreateNew leaves it Nothing
''' and Dispose clears it, after which GrabarFicheroLeeme returns without writing.
''' </summary>
Public Class GeneradorFicheroLeeme
    Implements IDisposable

#Region "Declaraciones"

    ''' <summary>
    ''' Folder the readme is written into; only the constructors, Create and Dispose assign its
    ''' backing field, and GrabarFicheroLeeme does nothing while it is Nothing.
    ''' </summary>
    Protected Friend ReadOnly Property DirectorioParaEnviarDI() As System.IO.DirectoryInfo

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Protected, so outside code gets an instance only through CreateNew, Create or the public
    ''' constructor; it leaves the folder unset.
    ''' </summary>
    Protected Sub New()
        _DirectorioParaEnviarDI = Nothing
    End Sub
    ''' <summary>
    ''' Returns an instance with no folder; since the property has no setter, GrabarFicheroLeeme on
    ''' it always returns without writing.
    ''' </summary>
    Public Shared Function CreateNew() As GeneradorFicheroLeeme
        Return New GeneradorFicheroLeeme
    End Function
    ''' <summary>
    ''' Same result as the public constructor, but fills the backing field directly through an
    ''' object initializer, which this shared member can reach from inside the class.
    ''' </summary>
    Public Shared Function Create(ByVal paramDirectorioParaEnviarDI As System.IO.DirectoryInfo) As GeneradorFicheroLeeme
        Return New GeneradorFicheroLeeme With {
            ._DirectorioParaEnviarDI = paramDirectorioParaEnviarDI
        }
    End Function
    ''' <summary>
    ''' Runs the protected constructor first, then stores the folder; Nothing is accepted and only
    ''' turns GrabarFicheroLeeme into a no-op.
    ''' </summary>
    Public Sub New(ByVal paramDirectorioParaEnviarDI As System.IO.DirectoryInfo)
        MyClass.New()
        _DirectorioParaEnviarDI = paramDirectorioParaEnviarDI

    End Sub

#End Region

#Region "Metodos Crear Informe H120"
    ''' <summary>
    ''' The lines are fixed and depend on no instance state, so this works on any instance, even one
    ''' without a folder or already disposed.
    ''' </summary>
    Public Function ToInformeLeeme() As String
        Using StringFichero As New System.IO.StringWriter
            StringFichero.WriteLine(" '----------------------------------------------------------------")
            StringFichero.WriteLine(" ' Información sobre la forma de recuperar los ficheros  recibidos")
            StringFichero.WriteLine(" '----------------------------------------------------------------")

            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' Has recibido una serie de correos y cada uno de ellos y lleva un único fichero adjunto")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' Si se han enviado ficheros grandes, se han partido previamente y luego se han comprimido,")
            StringFichero.WriteLine(" ' por ello los primero que tienes que hacer es grabar todos los adjuntos en una carpeta de trabajo")
            StringFichero.WriteLine(" ' donde recuperaremos (reconstruiremos) los ficheros originales")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' Una vez hecho eso, sigue los siguientes pasos:")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' 1) Cambia de nombre los ficheros [*_recuperacion02.TXT] por  [*_recuperacion02.BAT] ")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' 2) Selecciona todos los ficheros ZIP")
            StringFichero.WriteLine(" '     - Botón derecho del ratón ")
            StringFichero.WriteLine(" '     - Seleccionar la opción del extractor de ficheros comprimidos  (en mi caso 7-Zip)")
            StringFichero.WriteLine(" '     - Seleccionar la opción [extraer aquí]")
            StringFichero.WriteLine(" '     - Hacer Clic para seleccionar y ejecutar esa opción")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' 3) Ejecutar uno detrás de otro los ficheros BAT")
            StringFichero.WriteLine(" '     - También funciona la forma alternativa de seleccionar UNICAMENTE  TODOS los ficheros BAT")
            StringFichero.WriteLine(" '     - Botón derecho del ratón y selecciona la opción [Abrir]")
            StringFichero.WriteLine(" '     - Hacer clic sobre esa opción para ejecutarla")
            StringFichero.WriteLine(" '     - Se ejecutaran (mas o menos) a la vez los ficheros BAT y se reconstruirán los ficheros originales")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' 4) Por ultimo tienes que cerrar, una a una, las ventanas  del [símbolo del sistema] que están abiertas")
            StringFichero.WriteLine(" '    y que es donde se han ejecutado los ficheros BAT.")
            StringFichero.WriteLine(" ' ")
            StringFichero.WriteLine(" ' -----")
            StringFichero.WriteLine(" ' /Eof")
            StringFichero.Flush()
            Return StringFichero.ToString
        End Using
    End Function
    ''' <summary>
    ''' The two early exits return silently, while a folder that is set but missing on disk raises
    ''' an exception instead of writing.
    ''' </summary>
    Public Sub GrabarFicheroLeeme()
        Dim StringFicheroLeeme As String = ToInformeLeeme()

        If String.IsNullOrWhiteSpace(StringFicheroLeeme) Then Exit Sub
        If DirectorioParaEnviarDI Is Nothing Then Exit Sub

        Dim nombreSoloConExtension = "_leeme.txt"
        ' Grabamos ahora el fiche leeme
        If Not Me.DirectorioParaEnviarDI.Exists Then
            ' The message carries the local time in the current culture's full date/time pattern
            ' plus the module, type and method names read through reflection, here
            ' GeneradorFicheroLeeme and GrabarFicheroLeeme.
            Dim mensaje As String
            Using pw = New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                pw.WriteLine("----")
                pw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                pw.WriteLine("ERROR {0} > {1} > {2}", System.Reflection.MethodBase.GetCurrentMethod.Module.Name,
                             System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                             System.Reflection.MethodBase.GetCurrentMethod.Name)
                pw.WriteLine("Problemas - No existe el directorio donde están los ficheros que se mandaran por correo electrónico.")
                pw.WriteLine("----")
                pw.WriteLine("/ Eof")
                pw.Flush()
                mensaje = pw.ToString
            End Using
            ' Callers see an ArgumentNullException with parameter name NombreFicheroFileInfo for a
            ' folder that is set but absent on disk.
            Throw New ArgumentNullException("NombreFicheroFileInfo", mensaje)
        End If
        ' Tenemos el directorio de trabajo 
        Dim ruta As String = Me.DirectorioParaEnviarDI.FullName
        ' The name is constant, so every call targets the same _leeme.txt in the folder.
        Dim FicheroLeeme As New System.IO.FileInfo(String.Format("{0}/{1}", ruta, nombreSoloConExtension))
        ' The text must be set on the saver before ExecuteTrabajo runs, since that call does the
        ' write.
        Using FileSave As New Dll_Wpf_UC_Libreria_2020.Util.IO.FileSaveTxtCqs2021(FicheroLeeme)
            FileSave.TextoQueSeGrabaEnDisco = StringFicheroLeeme
            FileSave.ExecuteTrabajo()
        End Using
    End Sub


#End Region

#Region "Implemetacion IDepo"
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    Private campoDisposedValue As Boolean

    ''' <summary>
    ''' The flag is set before state is cleared, so a second call does nothing; the managed branch
    ''' also drops the folder, which makes later GrabarFicheroLeeme calls return without writing.
    ''' </summary>
    Protected Overridable Sub Dispose(paramQuienMellama As Boolean)
        If Not campoDisposedValue Then
            If paramQuienMellama Then

                ' Libero recursos Managed  Administrador  
                campoDisposedValue = True
                LiberarRecursosNoAdministrados()
                If Me.DirectorioParaEnviarDI IsNot Nothing Then
                    _DirectorioParaEnviarDI = Nothing
                End If


            Else
                ' Llamada desde el recolector de basura
                ' Libero recursos no administrados
                LiberarRecursosNoAdministrados()

            End If

        End If
    End Sub
    ''' <summary>
    ''' No me he fabricado recursos administrados
    ''' Asi que en el caso llamar a este método no hace nada
    ''' </summary>
    Private Sub LiberarRecursosNoAdministrados()

        'Nada que liberar

    End Sub
    ''' <summary>
    ''' This class declares no finalizer, so the False branch of Dispose(Boolean) is reached only
    ''' through a derived class.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in dispose(disposing as Boolean) above.

        Dispose(True)
        ' Call GC.SuppressFinalize() on the object of a class that contains a finalize method.
        '    By calling this method, you prevent the common language runtime from recalling the
        '    object's finalize method, because cleanup has already been fully accomplished by Dispose().
        GC.SuppressFinalize(Me)

    End Sub

#End Region

End Class
