Imports System.IO
Imports System.Threading
Imports Dll_Wpf_ParteArchivos2022
Imports Dll_Wpf_UC_Libreria_2020.Util.Ficheros.Busquedas
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Xunit

''' <summary>
''' Checks file splitting, the search options and the log.
''' </summary>
Public Class PreparacionTests
    <Fact>
    Public Sub PartirArchivos_TrozosNoMayoresQueElLimite_QueUnidosEnOrdenDanElOriginal()
        Dim carpeta As DirectoryInfo = Directory.CreateTempSubdirectory()
        Dim fichero As New FileInfo(Path.Combine(carpeta.FullName, "pelicula.iso"))
        ' contenido(9999) holds 10000 bytes; with a 4096 limit that gives 4096 + 4096 + 1808,
        ' hence three pieces.
        Dim contenido(9999) As Byte
        Random.Shared.NextBytes(contenido)
        File.WriteAllBytes(fichero.FullName, contenido)
        Dim salida As New DirectoryInfo(Path.Combine(carpeta.FullName, "ParaEnviar"))

        Dim trozos As List(Of FileInfo)
        Using partir As New PartirArchivosCQS(salida, fichero, 4096, False, False, Nothing, CancellationToken.None)
            partir.ExecuteTrabajo()
            ' The list of pieces is taken before the object is disposed.
            trozos = partir.ListaFicherosMultipart
        End Using

        Assert.Equal(3, trozos.Count)
        Assert.All(trozos, Sub(trozo) Assert.True(trozo.Length <= 4096))
        ' Reading the pieces in list order and joining them must give back the original bytes.
        Assert.Equal(contenido, trozos.SelectMany(Function(trozo) File.ReadAllBytes(trozo.FullName)).ToArray())
        ' Changing each piece's extension to zip must still give three different names.
        Assert.Equal(3, trozos.Select(Function(trozo) Path.ChangeExtension(trozo.Name, "zip")).Distinct().Count())
        ' The recovery text must hold a copy /b command that joins the quoted pieces with + in
        ' list order into pelicula.iso.
        Dim recuperacion As String = File.ReadAllText(Path.Combine(salida.FullName, "pelicula.iso_recuperacion02.txt"))
        Dim union As String = String.Join("+", trozos.Select(Function(trozo) $"""{trozo.Name}"""))
        Assert.Contains($"copy /b {union} ""pelicula.iso""", recuperacion)
        ' Splitting must leave the original file in place.
        Assert.True(File.Exists(fichero.FullName))
    End Sub

    <Fact>
    Public Sub BuscarFicheros_ConLasOpcionesDeDirectorCQS_SoloEncuentraElFicheroNormal()
        Dim carpeta As DirectoryInfo = Directory.CreateTempSubdirectory()
        ' Only normal.txt should be found: the empty file, the hidden one and the one in a
        ' subfolder are all expected to be skipped with these options.
        File.WriteAllText(Path.Combine(carpeta.FullName, "normal.txt"), "datos")
        File.WriteAllText(Path.Combine(carpeta.FullName, "vacio.txt"), String.Empty)
        Dim oculto As String = Path.Combine(carpeta.FullName, ".oculto.txt")
        File.WriteAllText(oculto, "datos")
        File.SetAttributes(oculto, FileAttributes.Hidden)
        File.WriteAllText(Path.Combine(carpeta.CreateSubdirectory("sub").FullName, "dentro.txt"), "datos")

        Using opciones As New OpcionesDeBusquedaVO With {
                .PermitirDirectoriosReadOnly = True,
                .PermitirFicherosReadOnly = True
            }, busqueda As New BuscarFicherosCqsTask(opciones, carpeta, Nothing, CancellationToken.None)
            busqueda.ExecuteTrabajo()
            Assert.Equal({"normal.txt"}, busqueda.ListaFicherosOfFileInfo.Select(Function(f) f.Name))
        End Using
    End Sub

    <Fact>
    Public Sub LogSencillo2020_AñadeSusEntradas_YElNullNoEscribeNada()
        ' A snapshot of the existing .log files, used to show that the null log creates none.
        Dim logsAntes As String() = Directory.GetFiles(AppContext.BaseDirectory, "*.log")
        Dim nulo As ILogSencillo2020 = New LogSencillo2020Null()
        nulo.WriteEntryInfo("no se escribe")
        nulo.Close()
        Assert.Equal(logsAntes, Directory.GetFiles(AppContext.BaseDirectory, "*.log"))

        Dim nombre As String = $"log_{Guid.NewGuid():N}"
        Dim log As ILogSencillo2020 = New LogSencillo2020(nombre)
        ' With one argument the text goes through String.Format, so {0} becomes the piece name.
        log.WriteEntry(" ---- [{0}]", "trozo.001.multipart")
        log.WriteEntryError("fallo")
        log.Close()
        ' A second object on the same name appends to the file, so three lines are expected.
        Dim otroLog As ILogSencillo2020 = New LogSencillo2020(nombre)
        otroLog.WriteEntryInfo("segunda vez")

        Dim lineas As String() = File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, $"{nombre}.log"))
        Assert.Equal(3, lineas.Length)
        Assert.EndsWith(" ---- [trozo.001.multipart]", lineas(0))
        ' The type is padded to seven characters, so the line holds "[ERROR  ]", and only "[ERROR"
        ' is checked.
        Assert.Contains("[ERROR", lineas(1))
        Assert.EndsWith("segunda vez", lineas(2))
    End Sub
End Class
