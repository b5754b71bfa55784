' Wraps System.IO.Compression to add one file to a zip archive or to extract a whole archive into
' a folder, reporting failures as ZipComprimeFicheroException or ZipDescomprimeFicheroException
' carrying the paths involved and a timestamped text. The short Comprimir and Descomprimir
' overloads only derive default paths and delegate to the full overloads, which hold all the
' validation. Each full overload clears the three path fields on entry and fills them only after
' success, so the read-only properties describe the last operation that completed and are Nothing
' after a failure. Dispose only drops those references.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.IO.Compression

Public Class ZipFichero2021
    Implements IDisposable
    ''' <summary>
    ''' Source file of the last successful Comprimir; Descomprimir leaves it Nothing.
    ''' </summary>
    Private campoNombreDelFicheroQueSeComprimeFI As FileInfo = Nothing
    ''' <summary>
    ''' Archive used by the last successful Comprimir or Descomprimir.
    ''' </summary>
    Private campoNombreFicheroDelContenedorZipFI As FileInfo = Nothing
    ''' <summary>
    ''' Target folder of the last successful Descomprimir; Comprimir leaves it Nothing.
    ''' </summary>
    Private campoDirectorioParaDescomprimirFicheroZipDI As DirectoryInfo = Nothing
    ''' <summary>
    ''' Set by the first Dispose call and never cleared.
    ''' </summary>
    Private campoDisposedValue As Boolean
    Public ReadOnly Property NombreDelFicheroQueSeComprimeFI As FileInfo
        Get
            Return Me.campoNombreDelFicheroQueSeComprimeFI
        End Get
    End Property
    Public ReadOnly Property NombreFicheroDelContenedorZipFI As FileInfo
        Get
            Return Me.campoNombreFicheroDelContenedorZipFI
        End Get
    End Property
    Public ReadOnly Property DirectorioParaDescomprimirFicheroZipDI As DirectoryInfo
        Get
            Return Me.campoDirectorioParaDescomprimirFicheroZipDI
        End Get
    End Property
    Public Sub New()
        Me.campoNombreDelFicheroQueSeComprimeFI = Nothing
        Me.campoNombreFicheroDelContenedorZipFI = Nothing
        Me.campoDirectorioParaDescomprimirFicheroZipDI = Nothing
    End Sub
    ''' <summary>
    ''' Returns a fresh instance whose three path properties are Nothing, the same as calling New.
    ''' </summary>
    Public Shared Function CreateNew() As ZipFichero2021
        Return New ZipFichero2021()
    End Function
    ''' <summary>
    ''' Adds one file to an archive, creating the archive when it is absent or opening it for update
    ''' when present, under the entry name given or, if that is null or blank, the source file's own
    ''' name. Checks run in order: null source, missing source, null archive. Each builds a short
    ''' cause text, wraps it in a header with local time and module &gt; type &gt; method, and
    ''' throws with an ArgumentNullException or FileNotFoundException as inner exception.
    ''' </summary>
    Public Sub Comprimir(
        ByVal paramNombreDeFicheroQueSeComprimeFI As FileInfo,
        ByVal paramNombreDeFicheroDelContenedorZipFI As FileInfo,
        ByVal paramNombreFicheroDentroDelContenedorZipString As String)

        ' Cleared before anything can fail, so a thrown exception leaves no stale paths from a
        ' previous call.
        Me.campoNombreDelFicheroQueSeComprimeFI = Nothing
        Me.campoNombreFicheroDelContenedorZipFI = Nothing
        Me.campoDirectorioParaDescomprimirFicheroZipDI = Nothing

        Dim ZipAqui As ZipArchive = Nothing

        Try
            ' Comprueba que llegan los datos necesarios
            If (paramNombreDeFicheroQueSeComprimeFI Is Nothing) Then
                Dim myMsg1 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("Nombre del fichero que se va a comprimir es NULL.")
                    escritor.WriteLine("El parámetro que contiene el nombre fichero que se va a comprimir tiene un valor NULL")
                    escritor.Flush()
                    myMsg1 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myMsg2 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("----")
                    ' The -16 alignment pads the label to 16 characters, and F is the full long
                    ' date and time pattern of the current culture.
                    escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                    ' GetCurrentMethod names this Comprimir overload; the same three-part header
                    ' opens every error text built in the class.
                    escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                    escritor.WriteLine(myMsg1)
                    escritor.Flush()
                    myMsg2 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myEx As New ArgumentNullException("paramNombreDeFicheroQueSeComprimeFI", myMsg1)
                Throw New ZipComprimeFicheroException(
                    myMsg2, paramNombreDeFicheroQueSeComprimeFI, paramNombreDeFicheroDelContenedorZipFI, paramNombreFicheroDentroDelContenedorZipString, myEx)
            End If
            If (Not paramNombreDeFicheroQueSeComprimeFI.Exists) Then
                Dim myMsg1 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("Nombre del fichero que se va a comprimir, No existe en el disco.")
                    escritor.WriteLine("Infracción de regla de negocio. El fichero que se va a comprimir tiene que existir")
                    escritor.Flush()
                    myMsg1 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myMsg2 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("----")
                    escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                    escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                    escritor.WriteLine(myMsg1)
                    escritor.Flush()
                    myMsg2 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myEx As New FileNotFoundException(myMsg1)
                Throw New ZipComprimeFicheroException(
                    myMsg2, paramNombreDeFicheroQueSeComprimeFI, paramNombreDeFicheroDelContenedorZipFI, paramNombreFicheroDentroDelContenedorZipString, myEx)
            End If
            If (paramNombreDeFicheroDelContenedorZipFI Is Nothing) Then
                Dim myMsg1 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("Nombre del fichero contenedor (zip) es NULL.")
                    escritor.WriteLine("Infracción de regla de negocio. El cliente que use esta función debe generar y pasar este valor a esta función.")
                    escritor.Flush()
                    escritor.Flush() ' Hace un FLUSH delto que hay hecho hata este momento
                    myMsg1 = escritor.ToString() ' Vuelca lo realizado hasta ahora al stirng
                End Using ' Fin del protegido
                Dim myMsg2 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("----")
                    escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                    escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                    escritor.WriteLine(myMsg1)
                    escritor.Flush()
                    myMsg2 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myEx As New ArgumentNullException("paramNombreDeFicheroDelContenedorZipFI", myMsg1)
                Throw New ZipComprimeFicheroException(
                    myMsg2, paramNombreDeFicheroQueSeComprimeFI, paramNombreDeFicheroDelContenedorZipFI, paramNombreFicheroDentroDelContenedorZipString, myEx)
            End If

            ' Abriedo o creando el fichero contenedor ZIP 
            If paramNombreDeFicheroDelContenedorZipFI.Exists Then
                ZipAqui = ZipFile.Open(paramNombreDeFicheroDelContenedorZipFI.FullName, ZipArchiveMode.Update)
            Else
                ZipAqui = ZipFile.Open(paramNombreDeFicheroDelContenedorZipFI.FullName, ZipArchiveMode.Create)
            End If

            ' Modifica el nombre con el que se guarda el fichero dentro del contenedor ZIP
            If String.IsNullOrWhiteSpace(paramNombreFicheroDentroDelContenedorZipString) Then
                paramNombreFicheroDentroDelContenedorZipString = paramNombreDeFicheroQueSeComprimeFI.Name
            End If

            ' En un zip que ya existe, la entrada con el mismo nombre se sustituye, no se duplica
            If ZipAqui.Mode = ZipArchiveMode.Update Then ZipAqui.GetEntry(paramNombreFicheroDentroDelContenedorZipString)?.Delete()

            ' A comprimir
            ZipFileExtensions.CreateEntryFromFile(ZipAqui, paramNombreDeFicheroQueSeComprimeFI.FullName, paramNombreFicheroDentroDelContenedorZipString, CompressionLevel.Fastest)

            ' Ok
            Me.campoNombreDelFicheroQueSeComprimeFI = paramNombreDeFicheroQueSeComprimeFI
            Me.campoNombreFicheroDelContenedorZipFI = paramNombreDeFicheroDelContenedorZipFI
            Me.campoDirectorioParaDescomprimirFicheroZipDI = Nothing

        Catch exg As ZipComprimeFicheroException ' Capturo la excepcion DESCONTROLADA
            Throw
        Catch ex As Exception 'Capturo las excepciones lanzadas en este main y las relanzo
            Dim myMsg As String
            Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                escritor.WriteLine("----")
                escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                escritor.WriteLine("Error no previsto")
                escritor.Flush()
                myMsg = escritor.ToString()
            End Using ' Fin del protegido
            Throw New ZipComprimeFicheroException(
                myMsg, paramNombreDeFicheroQueSeComprimeFI, paramNombreDeFicheroDelContenedorZipFI, paramNombreFicheroDentroDelContenedorZipString, ex)
        Finally
            ' Libera los recursos
            If (ZipAqui IsNot Nothing) Then
                ZipAqui.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same as the full overload with the entry name left to default to the source file's name; the
    ''' Catch only rethrows, keeping the original stack.
    ''' </summary>
    Public Sub Comprimir(
        ByVal paramNombreDeFicheroQueSeComprimeFI As FileInfo,
        ByVal paramNombreDeFicheroDelContenedorZipFI As FileInfo)
        Try
            Me.Comprimir(paramNombreDeFicheroQueSeComprimeFI, paramNombreDeFicheroDelContenedorZipFI, Nothing)
        Catch ex As Exception 'Capturo las excepciones lanzadas en este main y las relanzo
            'Desde a función que me llama me preocupo escribo a pantalla
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Places the archive next to the source with its extension replaced, so C:\datos\informe.txt
    ''' becomes C:\datos\informe.zip, and a name without extension just gains .zip. A null source
    ''' leaves the archive path Nothing, and the full overload then reports the null source first.
    ''' </summary>
    Public Sub Comprimir(
        ByVal paramNombreDeFicheroQueSeComprimeFI As FileInfo)
        Try

            Dim laRutaDelFicheroZipString As String
            Dim LaRutaDelFicheroZipFI As FileInfo = Nothing

            If (paramNombreDeFicheroQueSeComprimeFI IsNot Nothing) Then
                ' Prepara el nombre de salida del fichero ZIP
                laRutaDelFicheroZipString = paramNombreDeFicheroQueSeComprimeFI.FullName
                laRutaDelFicheroZipString = Path.ChangeExtension(laRutaDelFicheroZipString, "zip")
                LaRutaDelFicheroZipFI = New FileInfo(laRutaDelFicheroZipString)
            End If

            Me.Comprimir(paramNombreDeFicheroQueSeComprimeFI, LaRutaDelFicheroZipFI, Nothing)
        Catch ex As Exception 'Capturo las excepciones lanzadas en este main y las relanzo
            'Desde a función que me llama me preocupo escribo a pantalla
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Extracts every entry of an existing archive into a folder, creating the folder if needed.
    ''' Null and missing archives are rejected with the same wrapped-message pattern as Comprimir;
    ''' on success only the archive and folder properties are set.
    ''' </summary>
    Public Sub Descomprimir(
        ByVal paramNombreDeFicheroDelContenedorZipFI As FileInfo,
        ByVal paramDirectorioParaDescomprimirFicheroZipDI As DirectoryInfo)

        ' Cleared up front, as in Comprimir, so a failure leaves all three Nothing.
        Me.campoNombreDelFicheroQueSeComprimeFI = Nothing
        Me.campoNombreFicheroDelContenedorZipFI = Nothing
        Me.campoDirectorioParaDescomprimirFicheroZipDI = Nothing

        Try
            ' Comprueba que llegan los datos necesarios
            If (paramNombreDeFicheroDelContenedorZipFI Is Nothing) Then
                Dim myMsg1 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("Nombre del fichero contenedor es NULL.")
                    escritor.WriteLine("Infracción de regla de negocio. El cliente que use esta función debe generar y pasar este valor a esta función.")
                    escritor.Flush()
                    myMsg1 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myMsg2 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("----")
                    escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                    escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                    escritor.WriteLine(myMsg1)
                    escritor.Flush()
                    myMsg2 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myEx As New ArgumentNullException("paramNombreDeFicheroDelContenedorZipFI", myMsg1)
                Throw New ZipDescomprimeFicheroException(
                    myMsg2, paramNombreDeFicheroDelContenedorZipFI, paramDirectorioParaDescomprimirFicheroZipDI, myEx)
            End If
            If (Not paramNombreDeFicheroDelContenedorZipFI.Exists) Then
                Dim myMsg1 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("Nombre del fichero contenedor (Zip) No existe en el disco.")
                    escritor.WriteLine("Infracción de regla de negocio. El fichero ZIP que se va a descomprimir tiene que existir")
                    escritor.Flush()
                    myMsg1 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myMsg2 As String
                Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                    escritor.WriteLine("----")
                    escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                    escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                    escritor.WriteLine(myMsg1)
                    escritor.Flush()
                    myMsg2 = escritor.ToString()
                End Using ' Fin del protegido
                Dim myEx As New FileNotFoundException(myMsg1)
                Throw New ZipDescomprimeFicheroException(
                    myMsg2, paramNombreDeFicheroDelContenedorZipFI, paramDirectorioParaDescomprimirFicheroZipDI, myEx)
            End If

            ' Crea la carpeta si no existe y abierto
            If (Not paramDirectorioParaDescomprimirFicheroZipDI.Exists) Then paramDirectorioParaDescomprimirFicheroZipDI.Create()

            ' Descomprime
            Using ZipAquiDescompresion As ZipArchive = ZipFile.Open(paramNombreDeFicheroDelContenedorZipFI.FullName, ZipArchiveMode.Read)

                ' Descomprime 
                ZipFileExtensions.ExtractToDirectory(ZipAquiDescompresion, paramDirectorioParaDescomprimirFicheroZipDI.FullName)

            End Using 'El Using hace el Dispose() del ZIP comprimido

            ' Pasaos las pruebas entonces es correcto y actualizas las propiedades del contenedorZip de esta clase
            Me.campoNombreFicheroDelContenedorZipFI = paramNombreDeFicheroDelContenedorZipFI
            Me.campoDirectorioParaDescomprimirFicheroZipDI = paramDirectorioParaDescomprimirFicheroZipDI

        Catch exIO As IO.IOException
            Dim myMsg As String
            Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                escritor.WriteLine("----")
                escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                escritor.WriteLine("Problemas en el proceso de DESCOMPRIMIR un fichero Zip.")
                escritor.WriteLine("El fichero que se descomprime ya existe en la carpeta donde se descomprime el fichero comprimido")
                escritor.WriteLine("Se interrumpe la operación para no sobrescribir ningún fichero.")
                escritor.Flush()
                myMsg = escritor.ToString()
            End Using ' Fin del protegido
            Throw New ZipDescomprimeFicheroException(
                myMsg, paramNombreDeFicheroDelContenedorZipFI, paramDirectorioParaDescomprimirFicheroZipDI, exIO)
        Catch exg As ZipDescomprimeFicheroException ' Capturo la excepcion DESCONTROLADA
            Throw
        Catch ex As Exception
            Dim myMsg As String
            Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                escritor.WriteLine("----")
                escritor.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                escritor.WriteLine(("ERROR {0} > {1} > {2}"), Reflection.MethodBase.GetCurrentMethod.Module.Name, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name)
                escritor.WriteLine("Problemas en el proceso de DESCOMPRIMIR un fichero Zip.")
                escritor.WriteLine("Error no previsto")
                escritor.Flush()
                myMsg = escritor.ToString()
            End Using ' Fin del protegido
            Throw New ZipDescomprimeFicheroException(
                myMsg,
                paramNombreDeFicheroDelContenedorZipFI, paramDirectorioParaDescomprimirFicheroZipDI, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Extracts into a folder named after the archive and placed beside it, so C:\datos\informe.zip
    ''' goes to C:\datos\informe\. Alternate separators are normalised and a trailing separator is
    ''' added before the DirectoryInfo is built.
    ''' </summary>
    Public Sub Descomprimir(
        ByVal paramNombreDeFicheroDelContenedorZipFI As FileInfo)

        Try
            ' Prepara la salida de la descompresion
            Dim LaRutaDondeSeDescomprimeString As String = paramNombreDeFicheroDelContenedorZipFI.DirectoryName
            Dim elNombreDeLaCarpetaString As String = Path.GetFileNameWithoutExtension(paramNombreDeFicheroDelContenedorZipFI.FullName) 'El nombre de la carpeta será el del fichero ZIP
            LaRutaDondeSeDescomprimeString = Path.Combine(LaRutaDondeSeDescomprimeString, elNombreDeLaCarpetaString)
            LaRutaDondeSeDescomprimeString = LaRutaDondeSeDescomprimeString.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar)
            If (Not LaRutaDondeSeDescomprimeString.EndsWith(Path.DirectorySeparatorChar)) Then LaRutaDondeSeDescomprimeString = LaRutaDondeSeDescomprimeString & Path.DirectorySeparatorChar
            Dim LaRutaEnLaQueSeVaADescomprimirDI As New DirectoryInfo(LaRutaDondeSeDescomprimeString)

            Me.Descomprimir(paramNombreDeFicheroDelContenedorZipFI, LaRutaEnLaQueSeVaADescomprimirDI)

        Catch ex As Exception 'Capturo las excepciones lanzadas en este main y las relanzo
            'Desde a función que me llama me preocupo escribo a pantalla
            Throw
        End Try

    End Sub

#Region "IDisposable"


    ''' <summary>
    ''' True after Dispose; Comprimir and Descomprimir do not consult it, so an instance remains
    ''' usable afterwards.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        ' The flag is set before the clean-up so that a repeated Dispose does nothing; when called
        ' with False only the flag changes.
        If Not campoDisposedValue Then
            campoDisposedValue = True
            If paramQuienMeLLama Then
                If (campoNombreDelFicheroQueSeComprimeFI IsNot Nothing) Then campoNombreDelFicheroQueSeComprimeFI = Nothing
                If (campoNombreFicheroDelContenedorZipFI IsNot Nothing) Then campoNombreFicheroDelContenedorZipFI = Nothing
                If (campoDirectorioParaDescomprimirFicheroZipDI IsNot Nothing) Then campoDirectorioParaDescomprimirFicheroZipDI = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops the path references and tells the garbage collector that no finalization is needed for
    ''' this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(paramQuienMeLLama:=True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
