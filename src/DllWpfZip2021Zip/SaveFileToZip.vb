Imports Dll_Wpf_UC_Libreria_2020.Util.Interfaces
Imports System.IO
''' <summary>
''' Command that compresses one file and exposes the resulting archive through
''' NombreFicheroDelContenedorZipFI.
''' </summary>
Public NotInheritable Class SaveFileToZip
    Implements ICommandSencilla, IDisposable
#Region "Propiedades"
    Private campoFicheroQueSeComprimeFI As FileInfo
    Public Property FicheroQueSeComprimeFI As FileInfo
        Get
            Return Me.campoFicheroQueSeComprimeFI
        End Get
        Set(value As FileInfo)
            If value Is Nothing Then
                Me.campoFicheroQueSeComprimeFI = Nothing
            Else
                ' Keeps a separate FileInfo for the same full path instead of the caller's
                ' instance. Assigning Nothing clears the field.
                Me.campoFicheroQueSeComprimeFI = New FileInfo(value.FullName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until a compression run completes, then holds the archive reported by
    ''' ZipFichero2021.
    ''' </summary>
    Public ReadOnly Property NombreFicheroDelContenedorZipFI As FileInfo
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Protected, so outside code builds instances through CreateNew, Create or the public
    ''' FileInfo constructor.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        Me.FicheroQueSeComprimeFI = Nothing
        Me._NombreFicheroDelContenedorZipFI = Nothing
    End Sub
#End Region
#Region "Constructores Shared"
    ''' <summary>
    ''' Constructor de nuevo objeto interactivo
    ''' </summary>
    ''' <returns>Devuelve nuevo objeto SaveFileToZip </returns>
    Public Shared Function CreateNew() As SaveFileToZip
        Return New SaveFileToZip()
    End Function
    ''' <summary>
    ''' Constructor de nuevo objeto y seteamos valores
    ''' </summary>
    ''' <param name="paramNombreDeFicheroQueSeComprimeFI">FileInfo del fichero que se va a incorporar al contenedor Zip</param>
    ''' <returns></returns>
    Public Shared Function Create(paramNombreDeFicheroQueSeComprimeFI As FileInfo) As SaveFileToZip
        Dim instancia As New SaveFileToZip
        instancia.FicheroQueSeComprimeFI = paramNombreDeFicheroQueSeComprimeFI
        Return instancia
    End Function
    ''' <summary>
    ''' Constructor de nuevo objeto y seteamos valores
    ''' </summary>
    ''' <param name="paramNombreDeFicheroQueSeComprimeFI">FileInfo del fichero que se va a incorporar al contenedor Zip</param>
    Public Sub New(paramNombreDeFicheroQueSeComprimeFI As FileInfo)
        ' Runs the parameterless constructor first so both fields start at Nothing before the
        ' file is assigned.
        MyClass.New
        Me.FicheroQueSeComprimeFI = paramNombreDeFicheroQueSeComprimeFI
    End Sub
#End Region
#Region "Metodos Privados"
    ''' <summary>
    ''' Comprimimos el fichero y lo guardamos.
    ''' </summary>
    ''' <param name="paramNombreDeFicheroQueSeComprimeFI">fichero que estamos comprimienod</param>
    Private Sub Comprimir(paramNombreDeFicheroQueSeComprimeFI As FileInfo)
        Using compri As ZipFichero2021 = New ZipFichero2021
            compri.Comprimir(paramNombreDeFicheroQueSeComprimeFI)
            ' The archive name is read before the Using block disposes the compressor.
            Me._NombreFicheroDelContenedorZipFI = compri.NombreFicheroDelContenedorZipFI
        End Using
    End Sub
#End Region
#Region "Implementa Interface ICommandSencilla"
    ''' <summary>
    ''' Starts True, the same value CanExecute computes, so CanExecuteChanged fires only when
    ''' the two differ.
    ''' </summary>
    Private campoCanExecuteAnterior As Boolean = True
    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged
    ''' <summary>
    ''' Comprueba si puede lanzar el proceso de comprimir
    ''' </summary>
    ''' <returns>Verdadero si se puede ejecutar la función, falso si hay algun error y se deben detener los procesos.</returns>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
        Dim puedoEjecutar As Boolean = True
        ' Raises the event only when the result differs from the previous call.
        If Not Object.Equals(Me.campoCanExecuteAnterior, puedoEjecutar) Then
            Me.campoCanExecuteAnterior = puedoEjecutar
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End If
        Return puedoEjecutar
    End Function
    ''' <summary>
    ''' Comprimimos el fichero y lo guardamos.
    ''' </summary>
    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
        ' Passes the current property value on unchanged, including Nothing if no file was
        ' set.
        Me.Comprimir(Me.FicheroQueSeComprimeFI)
    End Sub
#End Region
#Region "Implementación de IDisposable"
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.campoDisposedValue
        End Get
    End Property
    Private campoDisposedValue As Boolean
    ''' <summary>
    ''' True (from Dispose()) marks the object disposed and drops the file reference. False only
    ''' releases unmanaged resources and leaves IsDisposed False.
    ''' </summary>
    Protected Sub Dispose(paramQuienMeLLama As Boolean)
        If Not Me.campoDisposedValue Then
            If paramQuienMeLLama Then
                Me.campoDisposedValue = True
                'Libero recursos NO administrados por el Framework .Net . (Objetos llamados automaticamente por .Net cuando no se usen)
                Me.LiberarRecursosNoAdministrados()
                'libero recursos ocupados administrados.
                If Me.FicheroQueSeComprimeFI IsNot Nothing Then Me.FicheroQueSeComprimeFI = Nothing
            Else
                Me.LiberarRecursosNoAdministrados()
            End If
        End If
    End Sub
    Private Sub LiberarRecursosNoAdministrados()
        ' Libere sus recursos no administrados aquí
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Called after cleanup so the garbage collector does not finalize an object that is
        ' already disposed.
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
