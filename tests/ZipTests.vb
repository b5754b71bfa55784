Imports System.IO
Imports Dll_Wpf_Zip_2021.Zip
Imports Xunit

Public Class ZipTests
    <Fact>
    Public Sub SaveFileToZip_ComprimeJuntoAlFichero_YDescomprimirDevuelveLosMismosBytes()
        Dim carpeta As DirectoryInfo = Directory.CreateTempSubdirectory()
        Dim fichero As New FileInfo(Path.Combine(carpeta.FullName, "setup.exe"))
        ' 5000 bytes cycling from 0 to 250, as i Mod 251 wraps at 251.
        Dim contenido As Byte() = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(fichero.FullName, contenido)

        Dim contenedor As FileInfo
        ' The zip is written next to the file with the file's base name, so setup.exe gives
        ' setup.zip.
        Using zip As New SaveFileToZip(fichero)
            zip.ExecuteTrabajo()
            ' Comprimir otra vez en el mismo zip sustituye la entrada, no la duplica.
            zip.ExecuteTrabajo()
            contenedor = zip.NombreFicheroDelContenedorZipFI
        End Using
        Assert.Equal(Path.Combine(carpeta.FullName, "setup.zip"), contenedor.FullName)
        ' FileInfo caches file data, so it is refreshed after the zip was written.
        contenedor.Refresh()

        ' Otro programa tiene el zip abierto para leer: se descomprime igual.
        Using descompresor As New ZipFichero2021(), lector As New FileStream(contenedor.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' Without a target folder, the file lands in a setup folder beside the zip.
            descompresor.Descomprimir(contenedor)
            Assert.Equal(contenido, File.ReadAllBytes(Path.Combine(carpeta.FullName, "setup", "setup.exe")))
            ' La carpeta del original ya tiene setup.exe: no se sobrescribe.
            Assert.Throws(Of ZipDescomprimeFicheroException)(Sub() descompresor.Descomprimir(contenedor, carpeta))
        End Using
    End Sub

    <Fact>
    Public Sub ComprimirUnFicheroQueNoExiste_LanzaZipComprimeFicheroException()
        ' Compressing a missing file is expected to throw ZipComprimeFicheroException.
        Dim noExiste As New FileInfo(Path.Combine(Directory.CreateTempSubdirectory().FullName, "no_existe.exe"))
        Using zip As New SaveFileToZip(noExiste)
            Assert.Throws(Of ZipComprimeFicheroException)(Sub() zip.ExecuteTrabajo())
        End Using
    End Sub
End Class
