' Builds the application's descriptive help text once and caches it in a shared field, so later
' calls return the same string without rebuilding it. The text explains that the tool sends every
' file of a folder by email, splitting large files, compressing executables and copying the
' results into a [Para Enviar] child folder.
Imports System.IO
Imports System.Globalization

Namespace Util.Menus
Public Class TextoDescripcionAplicacion
#Region "Variables Locales estáticas"

    ''' <summary>
    ''' Shared across all callers; it stays Nothing until the first GetDescripcion call fills it.
    ''' </summary>
    Private Shared campoTextoDescripcion As String
#End Region

    Public Shared Function GetDescripcion() As String
        ' Blank or Nothing means the text is not yet built; the check takes no lock, so two
        ' concurrent first calls may each build it, yielding identical text.
        If String.IsNullOrWhiteSpace(campoTextoDescripcion) Then
            ' StringWriter with CurrentCulture affects only culture-sensitive formatting; the
            ' lines here are literal, and WriteLine ends each with Environment.NewLine.
            Using sw As StringWriter = New StringWriter(CultureInfo.CurrentCulture)
                sw.WriteLine("")
                sw.WriteLine("============================================================")
                sw.WriteLine("Herramienta para: ")
                sw.WriteLine(" A) Enviar todos los ficheros de una carpeta a través del correo electrónico")
                sw.WriteLine("============================================================")
                sw.WriteLine("")
                sw.WriteLine("Es una herramienta para programadores ")
                sw.WriteLine("")
                sw.WriteLine("Esta Herramienta se ha diseñado para enviar todos los archivos de una carpeta a través del correo electrónico.")
                sw.WriteLine("")
                sw.WriteLine("El usuario de esta herramienta debe crear la carpeta (o no)")
                sw.WriteLine("y copiar en ella los archivos que se quieren enviar.")
                sw.WriteLine("")
                sw.WriteLine("La herramienta hace varias tareas.:")
                ' The 5Mb figure is fixed wording here and is not read from any value.
                sw.WriteLine("a) Parte los archivos grandes en trozos de menos de 5Mb para evitar")
                sw.WriteLine("   los problemas de mensajes devueltos por exceso de tamaño del archivo adjunto.")
                sw.WriteLine("")
                sw.WriteLine("b) Comprime aquellos archivos que sean ficheros ejecutables")
                sw.WriteLine("   para evitar problemas de seguridad con los servidores de correos.")
                sw.WriteLine("")
                sw.WriteLine("c) Copia todos los archivos partidos, comprimidos y normales en una carpeta hija")
                sw.WriteLine("   llamada [Para Enviar], y son realmente, los archivos de esa carpeta los que se")
                sw.WriteLine("   envían por correo electrónico.")
                sw.WriteLine("")
                sw.WriteLine("Una Observación:")
                sw.WriteLine("Los ficheros partidos, incluyen una fichero [bat] para volver a montarlos. Este fichero tiene ")
                sw.WriteLine("la extension [txt]. Para usarlo hay que cambiar la extension txt a la extension [bat]")
                sw.WriteLine("")
                sw.WriteLine("Otra observación:")
                sw.WriteLine("Esta Herramienta esta actualizada de otra que escribí hace muuuuccchhhoo tiempo, para poder mandar archivos por correo electrónico. Hoy en día con los discos virtuales creo que tiene poco recorrido, pero funciona muy bien (y me gusta) y por eso la he actualizado")
                sw.WriteLine("")
                sw.WriteLine("Una última Observación:")
                sw.WriteLine("Esta Herramienta ha sido diseñada para resolver un problema concreto mio,")
                sw.WriteLine("si a ti te sirve de ayuda me alegrare por ello.")
                sw.WriteLine("")
                sw.WriteLine("-----------------------------------------------")
                sw.WriteLine("Zaragoza (España) a 27 de diciembre del 2021")
                sw.WriteLine("-----------------------------------------------")
                sw.WriteLine("")

                ' Assigning before End Using captures the full text; after this the field is
                ' non-blank, so the branch is skipped on every later call.
                campoTextoDescripcion = sw.ToString()
            End Using
        End If

        ' Returns the cached text; callers receive the same String instance each time.
        Return campoTextoDescripcion
    End Function
End Class
End Namespace
