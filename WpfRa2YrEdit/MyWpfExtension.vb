Namespace My
    ''' <summary>
    ''' My for WPF: My.Application is the running WPF Application, My.Computer this machine.
    ''' </summary>
    <HideModuleName()>
    Module MyWpfExtension
        ReadOnly Property Application As Global.WpfRa2YrEdit.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.WpfRa2YrEdit.Application)
            End Get
        End Property

        ReadOnly Property Computer As New Global.Microsoft.VisualBasic.Devices.Computer
    End Module
End Namespace
