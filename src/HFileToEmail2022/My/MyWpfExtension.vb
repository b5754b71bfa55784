Namespace My
    ''' <summary>
    ''' My.Application: la aplicación WPF en marcha, como la clase Application de este programa.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MyWpfExtension
        Friend ReadOnly Property Application As Global.H_FileToEmail2022.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.H_FileToEmail2022.Application)
            End Get
        End Property
    End Module
End Namespace
