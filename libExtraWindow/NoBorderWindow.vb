''' <summary>
''' The maker's window library, written again from what its callers use: a window without the
''' system border. Windows built on it move themselves with DragMove.
''' </summary>
Public Class NoBorderWindow
    Inherits System.Windows.Window

    Public Sub New()
        WindowStyle = System.Windows.WindowStyle.None
    End Sub
End Class
