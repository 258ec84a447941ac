' An about window that appends the product name and version to its title text, can be dragged by
' Grid1 and closes when W8btn1 is released. A 50 ms DispatcherTimer, started on load and stopped
' on close, reads keyboard and mouse state on each tick. A/D, W/S and Q/E move box3d along Z, Y
' and X, while holding a mouse button turns box3d and btn3d. Translation, axis and angle live in
' fields, so the movement accumulates across ticks.
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Windows.Threading
Imports System.Windows.Input

Partial Public Class WinAbout


    Dim translate1 As Vector3D
    Dim axis1 As Vector3D
    Dim angle1 As Double
    ''' <summary>
    ''' State starts at the origin with the axis at (0.5, 0.5, 0.5) and an angle of 0.
    ''' </summary>
    Public Sub New()
        translate1 = New Vector3D
        translate1.X = 0
        translate1.Y = 0
        translate1.Z = 0

        axis1 = New Vector3D
        axis1.X = 0.5
        axis1.Y = 0.5
        axis1.Z = 0.5

        InitializeComponent()
    End Sub

    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp
        Me.Close()
    End Sub

    ''' <summary>
    ''' At 50 ms there are about 20 ticks a second, so a held key moves the box 0.1 per tick, about
    ''' 2 units a second.
    ''' </summary>
    Private WithEvents t1 As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(50)}
    Private Sub t1_tick() Handles t1.Tick

        Dim tsfm1 As New TranslateTransform3D(translate1)
        ' Built from the current state first, so a tick with no input keeps the last position and
        ' rotation.
        Dim rtfm1 As New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))

        If Keyboard.PrimaryDevice.IsKeyDown(Key.A) Then
            translate1.Z -= 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If


        If Keyboard.PrimaryDevice.IsKeyDown(Key.D) Then
            translate1.Z += 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.W) Then
            translate1.Y += 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If
        If Keyboard.PrimaryDevice.IsKeyDown(Key.S) Then
            translate1.Y -= 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If
        If Keyboard.PrimaryDevice.IsKeyDown(Key.Q) Then
            translate1.X += 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If
        If Keyboard.PrimaryDevice.IsKeyDown(Key.E) Then
            translate1.X -= 0.1
            tsfm1 = New TranslateTransform3D(translate1)
        End If

        ' Left wins when both buttons are down; each tick changes the angle by 2 degrees and
        ' shifts the axis, e.g. from (0.5, 0.5, 0.5) to (0.6, 0.4, 0.6).
        If Mouse.PrimaryDevice.LeftButton = MouseButtonState.Pressed Then
            angle1 += 2
            axis1.X += 0.1
            axis1.Y -= 0.1
            axis1.Z += 0.1
            rtfm1 = New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))
        ElseIf Mouse.PrimaryDevice.RightButton = MouseButtonState.Pressed Then
            angle1 -= 2
            axis1.X -= 0.1
            axis1.Y += 0.1
            axis1.Z -= 0.1
            rtfm1 = New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))
        End If

        ' Translation is added before rotation, so the box is moved first and then rotated about
        ' the origin, which also swings the offset.
        Dim tfg1 As New Transform3DGroup
        tfg1.Children.Add(tsfm1)
        tfg1.Children.Add(rtfm1)
        box3d.Transform = tfg1

        ' btn3d follows only the angle, turning about the fixed Y axis and ignoring axis1 and
        ' translate1.
        btn3d.Transform = New RotateTransform3D(New AxisAngleRotation3D(New Vector3D(0, 1, 0), angle1), New Point3D(0, 0, 0))


    End Sub

    Private Sub WinAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        t1.Start()
        TxtAboutTitle.Text += My.Application.Info.ProductName + My.Application.Info.Version.ToString
    End Sub

    Private Sub WinAbout_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        t1.Stop()
    End Sub
End Class
