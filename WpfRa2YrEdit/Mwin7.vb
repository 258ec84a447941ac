' Gives a WPF window a glass look through the Desktop Window Manager API. AeroGlass first asks
' whether desktop composition is on. If it is, AeroGlass either extends the frame into the client
' area using a MARGINS value or turns on blur behind the window using a BLURBEHIND built by
' Create. When composition is off, or any step throws, the window gets a semi-transparent cyan
' brush instead.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Runtime.InteropServices

Module MWin7
    ''' <summary>
    ''' The fields are passed by reference to native code in their declaration order, so reordering
    ''' them changes what DwmExtendFrameIntoClientArea reads.
    ''' </summary>
    Public Structure MARGINS
        Public cxLeftWidth As Integer
        Public cxRightWidth As Integer
        Public cyTopHeight As Integer
        Public cyBottomHeight As Integer
    End Structure
    Public Structure BLURBEHIND
        Public Flags As Int32
        Public Enable As Int32
        Public RGNBlur As Int32
        Public Transition As Int32
        ''' <summary>
        ''' The result is passed by reference to DwmEnableBlurBehindWindow in field order, so the
        ''' order of Flags, Enable, RGNBlur and Transition must stay as declared.
        ''' </summary>
        Public Shared Function Create(Optional ByVal flag% = 3, _
                                      Optional ByVal enable1% = 1, _
                                      Optional ByVal rgnblur1% = 0, _
                                      Optional ByVal transition1% = 0) As BLURBEHIND
            Dim b As New BLURBEHIND
            b.Flags = flag
            b.Enable = enable1
            b.RGNBlur = rgnblur1
            b.Transition = transition1
            Return b
        End Function
    End Structure
    <DllImport("DwmApi.dll", SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function DwmExtendFrameIntoClientArea(ByVal hwnd As IntPtr, ByRef pMarInset As MARGINS) As Integer : End Function
    <DllImport("dwmapi.dll", SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Function DwmIsCompositionEnabled(ByRef enabledptr As Boolean) As Integer : End Function
    <DllImport("dwmapi", SetLastError:=True, CharSet:=CharSet.Ansi)> Private Function DwmEnableBlurBehindWindow(ByVal Hwnd As IntPtr, ByRef Blur As BLURBEHIND) As Long
    End Function
    Public Sub AeroGlass(ByVal window As Window, Optional Extend As Boolean = False, _
                         Optional Width As Integer? = Nothing)
        Try
            Dim desktopcomposited As Boolean '是否是经典主题
            ' The returned code is ignored, so if the call fails desktopcomposited stays False and
            ' the fallback brush is used.
            DwmIsCompositionEnabled(desktopcomposited)
            If Not desktopcomposited Then
                window.Background = New Media.SolidColorBrush(Media.Color.FromArgb(150, 0, 255, 255))
                Exit Try
            End If
            Dim hwnd = New WindowInteropHelper(window).Handle
            Dim mainWindowSrc As HwndSource = HwndSource.FromHwnd(hwnd)
            ' The WPF background of the HWND is made almost fully transparent so the DWM effect
            ' shows through the rendered content.
            mainWindowSrc.CompositionTarget.BackgroundColor = Media.Color.FromArgb(1, 0, 0, 0)
            Dim marg As New MARGINS
            ' Negative margins extend the frame over the whole client area. A given Width sets the
            ' right margin and the others to 0, so the glass is a strip of that width.
            marg.cxLeftWidth = If(Width.HasValue, 0, -1)
            marg.cxRightWidth = If(Width, -1)
            marg.cyTopHeight = If(Width.HasValue, 0, -1)
            marg.cyBottomHeight = If(Width.HasValue, 0, -1)
            ' Width only matters when Extend is True; otherwise marg is unused and blur covers the
            ' window with Create's defaults.
            If Extend Then
                DwmExtendFrameIntoClientArea(mainWindowSrc.Handle, marg)
            Else
                DwmEnableBlurBehindWindow(mainWindowSrc.Handle, BLURBEHIND.Create())
            End If
        Catch
            DbgOut("DwmApi 调用失败。" & Err.Description)
            window.Background = New Media.SolidColorBrush(Media.Color.FromArgb(150, 0, 255, 255))
        End Try
    End Sub
End Module
