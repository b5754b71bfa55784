' Exercises ZipFichero2021 end to end against a real drive and returns a text report of each step
' rather than throwing for expected problems. It recreates a working folder, writes a five-line
' text file, compresses it through the single-argument Comprimir, and checks that the derived zip
' exists. It then extracts that zip into the same folder, where the original file still sits,
' expecting the extraction to fail with an I/O error. An early failure ends the report with an
' emergency marker and returns what has been gathered so far.
Option Strict On
Option Explicit On
Imports System.IO
Namespace Test
Friend NotInheritable Class ZipFichero2021Test
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Every message goes into LaSalida, and the function's result is that writer's text, so a
    ''' caller only has to display the returned string.
    ''' </summary>
    Public Shared Function Test() As String
        Dim myRetorno As String = Nothing
        Using LaSalida As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
            LaSalida.WriteLine("Test de la clase [ZipFichero2021] ")

            ' ¿Qué disco estas usando?  
            LaSalida.WriteLine("Disco de trabajo para pruebas")
            Dim discoTrabajo As DriveInfo = Nothing
            ' DriveInfo accepts a drive letter without checking that the drive is present or
            ' ready, so this block only catches a malformed name; a missing drive surfaces later
            ' when the folder is created, outside any Catch here.
            Try
                ' Cambie el nombre del disco
                discoTrabajo = New DriveInfo("E") ' Mi disco USB portátil
            Catch ex As Exception
                LaSalida.WriteLine("PROBLEMAS")
                LaSalida.WriteLine("Ha ocurrido un error al definir el disco de pruebas")
                LaSalida.WriteLine("/ EOF DE EMEPRGENCIA ")
                LaSalida.Flush()
                myRetorno = LaSalida.ToString()
                Return myRetorno
            End Try
            LaSalida.WriteLine("Definido el disco de trabajo para pruebas {0}", discoTrabajo.Name)

            ' Defino un directorio para las pruebas
            LaSalida.WriteLine("Definiendo un directorio para pruebas")
            ' DriveInfo.Name ends in a separator, so drive E yields E:\pruebasCompresion/; the
            ' file APIs accept the mixed separators.
            Dim elDirectorioPruebas As New DirectoryInfo(String.Format("{0}{1}", discoTrabajo.Name, "pruebasCompresion/"))
            LaSalida.WriteLine("Directorio para pruebas {0}", elDirectorioPruebas)
            ' Desde cero, borro si existe el directorio y lo creo de nuevo
            If (elDirectorioPruebas.Exists()) Then
                elDirectorioPruebas.Delete(True)
                LaSalida.WriteLine("Directorio para pruebas previo borrado")
            End If
            LaSalida.WriteLine("Directorio para pruebas creado nuevo")
            elDirectorioPruebas.Create()

            ' Voy a generar un fichero dentro del mismo
            LaSalida.WriteLine("Definir el nombre de un fichero para pruebas")
            Dim elFicheroAtextoPruebas As New FileInfo(Path.Combine(elDirectorioPruebas.FullName, "pololo.txt"))
            LaSalida.WriteLine("Nombre de un fichero para pruebas {0}", elFicheroAtextoPruebas.FullName)

            ' Defino un texto para el mismo
            LaSalida.WriteLine("Generando un texto para el fichero")
            Dim TextoArepetir As String
            Using escritor As StringWriter = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                escritor.WriteLine("Primera linea de texto")
                escritor.WriteLine("Segunda linea de texto")
                escritor.WriteLine("Tercera linea de texto")
                escritor.WriteLine("Cuarta  linea de texto")
                escritor.WriteLine("Quinta  linea de texto")
                escritor.Flush()
                TextoArepetir = escritor.ToString()
            End Using
            LaSalida.WriteLine(TextoArepetir)
            ' creo el fichero
            LaSalida.WriteLine("Creando el fichero en disco")
            ' StreamWriter creates or overwrites the file, and the Using must close it before
            ' compressing so that the content is on disk.
            Using EscritorFicheroSecuencial As StreamWriter = New StreamWriter(elFicheroAtextoPruebas.FullName)
                LaSalida.WriteLine("Escribiendo en el fichero en disco")
                EscritorFicheroSecuencial.Write(TextoArepetir)
            End Using
            LaSalida.WriteLine("Hecho")

            ' Comprimo un un Zip
            LaSalida.WriteLine("Comprimiendo")
            Dim ProbarLaClase As ZipFichero2021
            ProbarLaClase = New ZipFichero2021
            ' With only the source file, Comprimir names the archive by swapping the extension, so
            ' pololo.txt becomes pololo.zip in the same folder.
            ProbarLaClase.Comprimir(elFicheroAtextoPruebas)
            LaSalida.WriteLine("Comprimiendo - Hecho")

            ' ¿Existe el fichero comprimido
            LaSalida.WriteLine("Comprobación de que existe el fichero comprimido")
            ' FileInfo caches its Exists answer, and Comprimir read it before the archive was
            ' written, so without Refresh this check would still see False.
            ProbarLaClase.NombreFicheroDelContenedorZipFI.Refresh()
            If (ProbarLaClase.NombreFicheroDelContenedorZipFI.Exists) Then
                LaSalida.WriteLine("El fichero comprimido Existe - Compruébalo visualmente")
            Else
                LaSalida.WriteLine("PROBLEMAS - El fichero comprimido NO Existe - Compruébalo visualmente")
                LaSalida.WriteLine("/ EOF DE EMEPRGENCIA ")
                LaSalida.Flush()
                myRetorno = LaSalida.ToString()
                Return myRetorno
            End If

            ' Compruebo que se genera un error cuando quiero descomprimir en el mismo directorio
            LaSalida.WriteLine("Descomprimiendo")
            LaSalida.WriteLine("Ruta donde se descomprime  {0}", elDirectorioPruebas)
            LaSalida.WriteLine("Fichero que Zip comprimido {0}", ProbarLaClase.NombreFicheroDelContenedorZipFI)
            ' The test folder already holds pololo.txt, so extracting the entry with that name
            ' collides; ExtractToDirectory does not overwrite and raises IOException, which
            ' Descomprimir wraps. The filter matches only when the inner exception is exactly
            ' IOException and not a subclass; any other failure propagates out of this function.
            Try
                ProbarLaClase.Descomprimir(ProbarLaClase.NombreFicheroDelContenedorZipFI, elDirectorioPruebas)
                LaSalida.WriteLine("Descomprimiendo PROBLEMA - NO SE HA DISPARADO UN ERROR PREVISTO")
            Catch ex As ZipDescomprimeFicheroException When ex.InnerException.GetType() Is GetType(IOException)
                LaSalida.WriteLine("Descomprimiendo ERROR - PREVISTO, Debe ocurrir")
                LaSalida.WriteLine(ex.Message)
            End Try
            LaSalida.WriteLine("Descomprimiendo - Hecho")

            LaSalida.Flush()
            myRetorno = LaSalida.ToString()
        End Using
        Return myRetorno
    End Function
End Class
End Namespace
