' Defines an exception for failures while compressing a file into a zip container, carrying a
' multi-line diagnostic text. The four standard constructors pass straight to Exception. The
' specific constructor first builds its message with the shared ComponerMensaje, then chains to
' the (message, innerException) constructor, so the inner exception is kept as InnerException and
' is also summarized in the text. That text records the local time, the error location, the state
' of the container file, the source file and the entry name, and then the inner exception's type
' and message.
Imports System.Runtime.Serialization
Imports System.IO
Imports System.Globalization

Public Class ZipComprimeFicheroException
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
    ''' Serialization constructor: the class adds no fields, so the base class restores everything.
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
    ''' <param name="paramNombreDeFicheroQueSeComprimeFI">Fichero que se va a comprimir.</param>
    ''' <param name="paramNombreDeFicheroDelContenedorZipFI"> Nobre del fichero contenedor donde se guardará el zip..</param>
    ''' <param name="paramNombreFicheroDentroDelContenedorZipString">Nombre interno que llevara el fichero al guardarlo en el contenedor.</param>
    ''' <param name="paramInnerException">excepción que llega por paramétro</param>
    ''' <remarks></remarks>
    Public Sub New(paramSituacionDelError As String,
                   paramNombreDeFicheroQueSeComprimeFI As FileInfo,
                   paramNombreDeFicheroDelContenedorZipFI As FileInfo,
                   paramNombreFicheroDentroDelContenedorZipString As String,
                   paramInnerException As Exception)
        ' ComponerMensaje must be Shared because it runs before the base constructor, when no
        ' instance members can yet be used.
        MyClass.New(ComponerMensaje(paramSituacionDelError,
                                    paramNombreDeFicheroQueSeComprimeFI,
                                    paramNombreDeFicheroDelContenedorZipFI,
                                    paramNombreFicheroDentroDelContenedorZipString,
                                    paramInnerException),
                    paramInnerException
                    )
    End Sub
    ''' <summary>
    ''' Null or missing inputs produce explanatory lines instead of throwing, so the exception can
    ''' be built from whatever values the failing code had at hand.
    ''' </summary>
    Private Shared Function ComponerMensaje(paramSituacionDelError As String,
                                            paramNombreDeFicheroQueSeComprimeFI As FileInfo,
                                            paramNombreDeFicheroDelContenedorZipFI As FileInfo,
                                            paramNombreFicheroDentroDelContenedorZipString As String,
                                            paramInnerException As Exception) As String
        Dim mensaje As String
        ' Uses the current culture so the date and the placeholder formatting follow the user's
        ' locale.
        Using sw As StringWriter = New StringWriter(CultureInfo.CurrentCulture)
            sw.WriteLine("----")
            ' "{0,-16}" pads the label on the right to 16 characters; "Fecha local " has 12, so
            ' four spaces are added. "F" is the full date and long time pattern.
            sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
            'Veamos si nos escriben información del error dejado en esta función.
            If String.IsNullOrWhiteSpace(paramSituacionDelError) Then
                'No nos han dado información de que falla, usamos la de la traza del método, como ayuda.
                sw.WriteLine("ERROR {0} > {1} > {2}",
                             System.Reflection.MethodInfo.GetCurrentMethod.Module.Name,
                             System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name,
                             System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Else
                ' A caller-supplied location is written verbatim and may itself span several
                ' lines.
                sw.WriteLine(paramSituacionDelError)
            End If

            sw.WriteLine("Problemas en el proceso de COMPRIMIR (Zip) un fichero.")
            sw.WriteLine("----")
            sw.WriteLine("Valores de trabajo de la función")
            ' Each FileInfo yields one of three lines: null, not existing (with its full path), or
            ' existing (with its full path). Exists reports what the FileInfo object holds, which
            ' may have been cached on an earlier access.
            If paramNombreDeFicheroDelContenedorZipFI Is Nothing Then
                sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) tiene un valor NULL")
            Else
                If Not paramNombreDeFicheroDelContenedorZipFI.Exists Then
                    sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) NO EXISTE en el disco [{0}]", paramNombreDeFicheroDelContenedorZipFI.FullName)
                Else
                    sw.WriteLine("Nombre Fichero Del Contenedor Zip (FI) [{0}]", paramNombreDeFicheroDelContenedorZipFI.FullName)
                End If
            End If
            ' Same three-way check for the file being compressed.
            If paramNombreDeFicheroQueSeComprimeFI Is Nothing Then
                sw.WriteLine("Nombre Fichero que se comprime (y se añade al contenedor Zip) (FI) (FI) tiene un valor NULL")
            Else
                If Not paramNombreDeFicheroQueSeComprimeFI.Exists Then
                    sw.WriteLine("Nombre Fichero que se comprime (y se añade al contenedor Zip) (FI) NO EXISTE en el disco [{0}]",
                                 paramNombreDeFicheroQueSeComprimeFI.FullName)
                Else
                    sw.WriteLine("Nombre Fichero que se comprime (y se añade al contenedor Zip) (FI) [{0}]",
                                 paramNombreDeFicheroQueSeComprimeFI.FullName)
                End If
            End If
            ' Null, empty and whitespace-only entry names are reported the same way.
            If String.IsNullOrWhiteSpace(paramNombreFicheroDentroDelContenedorZipString) Then
                sw.WriteLine("Nombre Fichero comprimido que se usa para guardarlo en el contenedor Zip Tiene un valor NULL, EMPTY o WhiteSpace")
            Else
                sw.WriteLine("Nombre Fichero comprimido que se usa para guardarlo en el contenedor Zip [{0}]", paramNombreFicheroDentroDelContenedorZipString)
            End If


            sw.WriteLine("----")
            sw.WriteLine("Mensaje de error del sistema:")
            ' A null inner exception is noted rather than dereferenced.
            If paramInnerException Is Nothing Then
                sw.WriteLine("Problema, el valor de la excepción recibida es Null")
            Else
                If paramInnerException.GetType Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                Else
                    ' ToString on a Type gives the namespace-qualified name, for example
                    ' System.IO.IOException.
                    sw.WriteLine("GetType: [{0}]", paramInnerException.GetType.ToString)
                End If
                sw.WriteLine("Message: [{0}]", paramInnerException.Message)
            End If
            sw.WriteLine("/ Eof")
            sw.Flush()
            ' The text is captured inside the Using block, before the writer is disposed.
            mensaje = sw.ToString
        End Using
        Return mensaje
    End Function
#End Region
End Class
