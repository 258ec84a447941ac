' Declares the native DWM structures and functions and uses them to give a WPF window a glass or
' blurred background. AeroGlass first asks whether desktop composition is on. If it is off, or if
' any step throws, the window gets a half-transparent cyan brush instead. Otherwise it makes the
' WPF render background almost transparent, then either extends the frame by the margins or
' enables blur behind the window. The window must already have a native handle: before that,
' HwndSource.FromHwnd returns Nothing and the call ends in the fallback.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media

Module MWin7

    ''' <summary>
    ''' The fields must stay in this order, because the structure is passed by reference to native
    ''' code that reads them by position.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure MARGINS
        Public cxLeftWidth As Integer
        Public cxRightWidth As Integer
        Public cyTopHeight As Integer
        Public cyBottomHeight As Integer
    End Structure

    Public Structure BLURBEHIND
        ''' <summary>
        ''' Fills the four fields in declaration order. AeroGlass uses only the default values.
        ''' </summary>
        Public Shared Function Create(Optional flag As Integer = 3, Optional enable1 As Integer = 1, Optional rgnblur1 As Integer = 0, Optional transition1 As Integer = 0) As BLURBEHIND
            Dim b As New BLURBEHIND
            b.Flags = flag
            b.Enable = enable1
            b.RGNBlur = rgnblur1
            b.Transition = transition1
            Return b
        End Function
        Public Flags As Integer
        Public Enable As Integer
        Public RGNBlur As Integer
        Public Transition As Integer
    End Structure

    Public Declare Function DwmExtendFrameIntoClientArea Lib "DwmApi.dll" (ByVal hwnd As IntPtr, _
    ByRef pMarInset As MARGINS) As Integer

    Public Declare Function DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef enabledptr As Boolean) As Integer

    Private Declare Function DwmEnableBlurBehindWindow Lib "dwmapi" (ByVal Hwnd As IntPtr, ByRef Blur As BLURBEHIND) As Long

    Public Sub AeroGlass(ByVal window As System.Windows.Window, Optional ByVal Extend As Boolean = False, Optional ByVal Width As Integer? = Nothing)
        Dim isEnabled As Boolean
        Try
            DwmIsCompositionEnabled(isEnabled)
            If Not isEnabled Then
                window.Background = New SolidColorBrush(Color.FromArgb(150, 0, 255, 255))
                Return
            End If
            Dim hwndSrc As HwndSource = HwndSource.FromHwnd(New WindowInteropHelper(window).Handle)
            hwndSrc.CompositionTarget.BackgroundColor = Color.FromArgb(1, 0, 0, 0)
            Dim glassMargins As MARGINS = New MARGINS
            ' A margin of -1 extends the glass over the whole client area; a given Width sets the
            ' right side and the others to 0, so the glass is a strip of that width.
            glassMargins.cxLeftWidth = If(Width.HasValue, 0, -1)
            glassMargins.cxRightWidth = If(Width, -1)
            glassMargins.cyTopHeight = If(Width.HasValue, 0, -1)
            glassMargins.cyBottomHeight = If(Width.HasValue, 0, -1)
            ' The HRESULT from either DWM call is not checked, so a failed call leaves the window
            ' as it is rather than reaching the fallback.
            If Extend Then
                DwmExtendFrameIntoClientArea(hwndSrc.Handle, glassMargins)
                Return
            End If
            DwmEnableBlurBehindWindow(hwndSrc.Handle, BLURBEHIND.Create())
        Catch ex As Exception
            DbgOut("DwmApi 调用失败。" & Err.Description)
            window.Background = New SolidColorBrush(Color.FromArgb(150, 0, 255, 255))
        End Try
    End Sub

End Module
