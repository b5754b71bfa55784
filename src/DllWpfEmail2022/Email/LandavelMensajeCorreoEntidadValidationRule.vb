' Checks a LandavelMensajeCorreoEntidad for WPF binding validation. The Object overload of
' Validate turns a null or non-convertible value into an invalid result, then hands the typed
' object to the typed overload. That overload checks three business rules: at least one To
' recipient, a From with a non-blank address, and a non-blank Subject. Every failure goes into one
' list, so all problems are reported together in a single numbered message instead of stopping at
' the first.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls
Namespace Email
Public Class LandavelMensajeCorreoEntidadValidationRule
    Inherits ValidationRule

    Implements IDisposable

    Private _disposedValue As Boolean

#Region "   Métodos para la validación del objeto [LandavelMensajeCorreoEntidad] "
    Public Overrides Function Validate(paramValue As Object, paramCultureInfo As CultureInfo) As ValidationResult

        ' A null culture is replaced so the StringWriter below always gets a format provider.
        If paramCultureInfo Is Nothing Then
            paramCultureInfo = CultureInfo.CurrentCulture
        End If

        If paramValue Is Nothing Then
            Using holdStream As New StringWriter(paramCultureInfo)
                holdStream.WriteLine("En teoría... el objeto [paramValue] debe contener un objeto [ LandavelMensajeCorreoEntidad]")
                holdStream.WriteLine("y en realidad contiene un valor [Nothing] ")
                holdStream.Flush()

                Return New ValidationResult(False, holdStream.ToString())
            End Using

        End If

        Dim aValidar As LandavelMensajeCorreoEntidad

        Try

            ' With Option Strict, an object of another type makes CType throw. The catch turns
            ' that into an invalid result carrying the exception text, so the error is shown as a
            ' message instead of being thrown to the caller.
            aValidar = CType(paramValue, LandavelMensajeCorreoEntidad)


        Catch ex As Exception
            Using holdStream As New StringWriter(paramCultureInfo)

                holdStream.WriteLine("Problemas de conversión")
                holdStream.WriteLine("En teoría... el objeto [paramValue] debe contener (en realidad) un objeto [LandavelMensajeCorreoEntidad]")
                holdStream.WriteLine("Problema: {0}", ex.Message)
                holdStream.Flush()

                Return New ValidationResult(False, holdStream.ToString())
            End Using

        End Try


        '   Ya (por fin) tengo el Objeto a validar
        Return Validate(aValidar)

    End Function

    Public Overloads Function Validate(paramMensajeCorreoEntidad As LandavelMensajeCorreoEntidad) As ValidationResult


        Dim listaErrores As New List(Of String)
        ' Starts as the valid result and is returned unchanged when no rule adds an error.
        Dim respuesta As ValidationResult = ValidationResult.ValidResult

        ' A null message returns at once with a single message, because the property checks below
        ' would fail on a null reference.
        If paramMensajeCorreoEntidad Is Nothing Then
            Return New ValidationResult(False, "El objeto {LandavelMensajeCorreoEntidad} que se tiene que validar, tiene un valor NULL")
        End If


        '   Aqui vienen la validaciones propiamente dichas, 
        If paramMensajeCorreoEntidad.To Is Nothing Then
            listaErrores.Add("La colección de destinatarios del correo electrónico Tiene un valor NULL. Regla de negocio, debe existir (por lo menos) un destinatario.")
        Else
            ' A To collection that exists but is empty still breaks the rule of at least one
            ' recipient.
            If paramMensajeCorreoEntidad.To.Count = 0 Then
                listaErrores.Add("FALTA - No existe ningún destinatario del correo electronico.Regla de negocio, debe existir por lo menos uno")
            End If
        End If

        '   El remitente
        If (paramMensajeCorreoEntidad.From Is Nothing) Then
            listaErrores.Add("El objeto que contiene el remitente del correo electrónico Tiene un valor NULL. Regla de negocio, debe existir (por lo menos) un remiyente.")
        Else
            ' Only the address is checked here; a blank display name is allowed.
            If (String.IsNullOrWhiteSpace(paramMensajeCorreoEntidad.From.Address)) Then
                listaErrores.Add("FALTA - No existe ningún remitente del correo electronico.Regla de negocio, debe existir por lo menos uno")
            End If
        End If

        If (String.IsNullOrWhiteSpace(paramMensajeCorreoEntidad.Subject)) Then
            listaErrores.Add("FALTA - El texto con el {subject} del mensaje no existe. Regla de negocio, El mensaje debe tener un pequeño resumen del contenido en el apartado Subject.")
        End If

        ' Example: with no recipients and a blank Subject, the text is "PROBLEMAS: (hay 2)"
        ' followed by "[1] - FALTA - No existe ningún destinatario..." and "[2] - FALTA - El texto
        ' con el {subject}...", in the order the checks ran.
        If listaErrores.Count > 0 Then
            Dim contador As Int32 = 0

            Using holdStream As New StringWriter(CultureInfo.CurrentCulture)
                '   Vamos cargando en el StringWriter...

                If listaErrores.Count = 1 Then
                    holdStream.WriteLine("PROBLEMA: (solo 1)")
                Else
                    holdStream.WriteLine("PROBLEMAS: (hay {0})", listaErrores.Count)
                End If

                For Each elemento As String In listaErrores
                    contador += 1


                    holdStream.WriteLine("[{0}] - {1}", contador, elemento)
                Next

                holdStream.Flush()

                respuesta = New ValidationResult(False, holdStream.ToString())
            End Using

        End If

        Return respuesta
    End Function

#End Region

    ' Código de Visual Basic añadido por Visual Basic para implementar corerctamente
    ' el modelo descartable
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property
    ''' <summary>
    ''' No resources are held here, so disposing only sets the flag that IsDisposed reports. Later
    ''' calls find the flag already set and do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
        If Not _disposedValue Then
            _disposedValue = True
            If paramQuienMeLLama Then
            End If
        End If
    End Sub

    ' Visual Basic agregó este código para implementar correctamente el modelo descartable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Ponga el código de limpieza en el interior del método 'Dispose(disposing As Boolean)'.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
