Imports System.IO

Namespace Util.IO
    ''' <summary>
    ''' Comando que graba TextoQueSeGrabaEnDisco en el fichero, sustituyendo lo que tuviera.
    ''' </summary>
    Public Class FileSaveTxtCqs2021
        Implements IDisposable

        Private ReadOnly campoFichero As FileInfo
        Public Property TextoQueSeGrabaEnDisco As String = String.Empty

        Public Sub New(paramFichero As FileInfo)
            campoFichero = paramFichero
        End Sub

        Public Sub ExecuteTrabajo()
            File.WriteAllText(campoFichero.FullName, TextoQueSeGrabaEnDisco)
        End Sub

        ''' <summary>
        ''' No retiene nada que liberar.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
