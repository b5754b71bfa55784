Imports System.Runtime.Serialization
Imports System.IO
Imports System.Globalization

''' <summary>
''' Counterpart for extraction failures. It reports the archive and the target folder instead of
''' the source file and the entry name.
''' </summary>
Public Class ZipDescomprimeFicheroException
    Inherits Exception
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    ''' <summary>
    ''' Serialization constructor, needed so the exception can be rebuilt after crossing a
    ''' serialization boundary.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#Region "New Específico para este objeto Exception"
    ''' <summary>
    ''' se guarda un mensaje de un problema dedicido dentro de la capa DAL
    ''' </summary>
    ''' <param name="paramSituacionDelError">string con valor distinto de null || String.Empty. En este parametro se introduce 
    ''' información de Donde se ha producido, que Parámetros recibe la función y que está devolviendo.</param>
    ''' <param name="paramNombreDeFicheroDelContenedorZipFI"> Nobre del fichero contenedor donde se guardará el zip..</param>
    ''' <param name="paramDirectorioParaDescomprimirFicheroZipDI">Nombre de la carpeta donde deseamos descomprimir el fichero.</param>
    ''' <param name="paramInnerException">excepción que llega por paramétro</param>
    ''' <remarks></remarks>
    Public Sub New(paramSituacionDelError As String,
                   paramNombreDeFicheroDelContenedorZipFI As FileInfo,
                   paramDirectorioParaDescomprimirFicheroZipDI As DirectoryInfo,
                   paramInnerException As Exception)
        ' The Shared composer runs before the base constructor. The inner exception is kept
        ' both in the text and as InnerException.
        MyClass.New(ComponerMensaje(paramSituacionDelError,
                                    paramNombreDeFicheroDelContenedorZipFI,
                                    paramDirectorioParaDescomprimirFicheroZipDI,
                                    paramInnerException),
                    paramInnerException
                    )
    End Sub
    ''' <summary>
    ''' Never throws on null or missing inputs. The output order is: "----", date, situation,
    ''' heading, archive, folder, "----", type and message, "/ Eof".
    ''' </summary>
    Private Shared Function ComponerMensaje(paramSituacionDelError As String,
                                            paramNombreDeFicheroDelContenedorZipFI As FileInfo,
                                            paramDirectorioParaDescomprimirFicheroZipDI As DirectoryInfo,
                                            paramInnerException As Exception) As String
        Dim mensaje As String
        Using sw As StringWriter = New StringWriter(CultureInfo.CurrentCulture)
            sw.WriteLine("----")
            ' The label is padded to 16 characters. The date uses the current culture's full
            ' pattern.
            sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
            'Veamos si nos escriben información del error dejado en esta función.
            If String.IsNullOrWhiteSpace(paramSituacionDelError) Then
                'No nos han dado información de que falla, usamos la de la traza del método, como ayuda.
                sw.WriteLine("ERROR {0} > {1} > {2}",
                             System.Reflection.MethodInfo.GetCurrentMethod.Module.Name,
                             System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name,
                             System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Else
                ' Used as given. A blank value instead prints a reflection line naming
                ' ComponerMensaje and this class, not the caller.
                sw.WriteLine(paramSituacionDelError)
            End If

            sw.WriteLine("Problemas en el proceso de DESCOMPRIMIR un fichero Zip.")
            sw.WriteLine("----")
            sw.WriteLine("Valores de trabajo de la función")
            ' The archive is checked for null first, then for existence, so Exists is never
            ' read on Nothing.
            If paramNombreDeFicheroDelContenedorZipFI Is Nothing Then
                sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) tiene un valor NULL")
            Else
                If Not paramNombreDeFicheroDelContenedorZipFI.Exists Then
                    sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) NO EXISTE en el disco [{0}]", paramNombreDeFicheroDelContenedorZipFI.FullName)
                Else
                    sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) [{0}]", paramNombreDeFicheroDelContenedorZipFI.FullName)
                End If
            End If
            ' The target folder is reported the same way. A folder that does not exist yet is
            ' printed with its full path.
            If paramDirectorioParaDescomprimirFicheroZipDI Is Nothing Then
                sw.WriteLine("Nombre de la carpeta donde se descomprime (DI) tiene un valor NULL")
            Else
                If Not paramDirectorioParaDescomprimirFicheroZipDI.Exists Then
                    sw.WriteLine("Nombre de la carpeta donde se descomprime (DI) NO EXISTE en el disco [{0}]",
                                 paramDirectorioParaDescomprimirFicheroZipDI.FullName)
                Else
                    sw.WriteLine("Nombre de la carpeta donde se descomprime (DI) [{0}]",
                                 paramDirectorioParaDescomprimirFicheroZipDI.FullName)
                End If
            End If
            sw.WriteLine("----")
            sw.WriteLine("Mensaje de error del sistema:")
            ' A null inner exception still produces a complete report with a note line.
            If paramInnerException Is Nothing Then
                sw.WriteLine("Problema, el valor de la excepción recibida es Null")
            Else
                If paramInnerException.GetType Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                Else
                    sw.WriteLine("GetType: [{0}]", paramInnerException.GetType.ToString)
                End If
                sw.WriteLine("Message: [{0}]", paramInnerException.Message)
            End If
            sw.WriteLine("/ Eof")
            sw.Flush()
            ' The text is read before the writer is disposed.
            mensaje = sw.ToString
        End Using
        Return mensaje
    End Function
#End Region
End Class
