''' <summary>
''' The startup window comes from StartupUri in Application.xaml.
''' </summary>
Public Class Application

    ' 应用程序级事件(例如启动、退出和未处理的异常)
    ' 可以在此文件中进行处理

    ''' <summary>
    ''' Builds a new AssemblyInfo on every read, as WpfRa2YrEdit's Application does.
    ''' </summary>
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property
End Class
