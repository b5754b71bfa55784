Imports System.IO
Imports H_FileToEmail2022
Imports Xunit

Public Class LeemeTests
    <Fact>
    Public Sub GrabarFicheroLeeme_EscribeElInformeEnLaCarpeta_YFallaSiLaCarpetaNoExiste()
        Dim carpeta As DirectoryInfo = Directory.CreateTempSubdirectory()
        ' The written _leeme.txt must match ToInformeLeeme exactly.
        Using generador As New GeneradorFicheroLeeme(carpeta)
            generador.GrabarFicheroLeeme()
            Assert.Equal(generador.ToInformeLeeme(), File.ReadAllText(Path.Combine(carpeta.FullName, "_leeme.txt")))
        End Using

        ' A folder that does not exist is expected to make GrabarFicheroLeeme throw
        ' ArgumentNullException, not an IO error.
        Using generador As New GeneradorFicheroLeeme(New DirectoryInfo(Path.Combine(carpeta.FullName, "no_existe")))
            Assert.Throws(Of ArgumentNullException)(Sub() generador.GrabarFicheroLeeme())
        End Using
    End Sub
End Class
