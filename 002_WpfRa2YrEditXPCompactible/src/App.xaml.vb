''' <summary>
''' The startup window comes from StartupUri in Application.xaml.
''' </summary>
Public Class Application

    ' 应用程序级事件(例如启动、退出和未处理的异常)
    ' 可以在此文件中进行处理
End Class
