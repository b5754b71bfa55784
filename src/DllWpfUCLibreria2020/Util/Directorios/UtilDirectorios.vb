Imports System.IO

Namespace Util.Directorios
    Public NotInheritable Class UtilDirectorios
        Private Sub New()
        End Sub

        ''' <summary>
        ''' La ruta terminada en un único separador de directorios.
        ''' </summary>
        Public Shared Function RutaAñadirAlFinalElCaracterDirectorySeparatorChar(paramRuta As String) As String
            ' Trims any trailing run of either separator and then adds one: "C:\datos\\" and
            ' "C:\datos/" both give "C:\datos\", and an empty path gives the separator alone.
            Return paramRuta.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        End Function

        Public Shared Function RutaCombine(paramDirectorio As DirectoryInfo, paramNombre As String) As String
            ' Path.Combine is used, so a rooted paramNombre replaces the directory.
            Return Path.Combine(paramDirectorio.FullName, paramNombre)
        End Function
    End Class
End Namespace
