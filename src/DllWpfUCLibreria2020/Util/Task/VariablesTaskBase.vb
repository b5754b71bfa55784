Imports System.Threading
Imports Dll_Wpf_UC_Libreria_2020.Util.Log
Imports Dll_Wpf_UC_Libreria_2020.Util.Numeros

Namespace Util.Task
    ''' <summary>
    ''' Base de las tareas: progreso, cancelación, estado y resultado. ResultadoValidacion queda en
    ''' Nothing hasta que una hija lo da.
    ''' </summary>
    Public Class VariablesTaskBase
        Implements IDisposable

#Region "Propiedades"
        ''' <summary>
        ''' Progress, TokenCancelacion and IsBusy are only stored here; nothing in this class
        ''' reports progress, checks the token or sets the flag, so each subclass decides when to
        ''' use them.
        ''' </summary>
        Public Property Progress As IProgress(Of PorcentajeRealizadoEventArgs)
        Public Property TokenCancelacion As CancellationToken
        ''' <summary>
        ''' Starts as Created, and no code in this class moves it on.
        ''' </summary>
        Public Property TaskStatus As System.Threading.Tasks.TaskStatus = System.Threading.Tasks.TaskStatus.Created
        Public Property IsBusy As Boolean
        Public Property ResultadoValidacion As System.Windows.Controls.ValidationResult

        Protected campoPorcentajeTareaRealizada As Integer
        Protected campoPorcentajeValor100x100Trabajo As Integer
        ''' <summary>
        ''' Se rellena y se pasa a Progress.Report.
        ''' </summary>
        Protected ProcentajeEvent As New PorcentajeRealizadoEventArgs
#End Region

        ''' <summary>
        ''' The constructor is protected, so code outside the class and its subclasses cannot create
        ''' a bare instance.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds the error text for a ValidationResult through TextoInformativoLog, and blank
        ''' parts are dropped: for example (False, Nothing, "Zip", "", "no existe") gives "ERROR -
        ''' [Zip] - no existe".
        ''' </summary>
        Protected Function ComponerMensajeParaErrorContent(paramEsCorrecto As Boolean,
                                                           paramExcepcion As Exception,
                                                           paramOrigen As String,
                                                           paramTipo As String,
                                                           paramMensaje As String) As String
            Return TextoInformativoLog.ComponerMensaje(paramEsCorrecto, paramExcepcion, paramOrigen, paramTipo, paramMensaje)
        End Function

#Region "IDisposable Support"
        Private campoDisposedValue As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return campoDisposedValue
            End Get
        End Property

        ''' <summary>
        ''' Only raises the flag, and paramQuienMeLLama is not read; an override that skips the base
        ''' call leaves IsDisposed False.
        ''' </summary>
        Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
            If Not campoDisposedValue Then
                campoDisposedValue = True
            End If
        End Sub

        ''' <summary>
        ''' A second call does nothing more, because the flag just stays True.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
