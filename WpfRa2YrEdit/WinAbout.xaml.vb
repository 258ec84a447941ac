' Runs the about window's animated 3D scene, redrawn by a 50 ms timer that starts on Loaded and
' stops on Closed. On each tick, keys A/D, W/S and Q/E shift a shared translation along Z, Y and
' X. Holding the left or right mouse button turns a shared angle and axis. Dragging Grid1 moves
' the window, and releasing the mouse on W8btn1 closes it. On load, the product name and version
' are appended to the title text.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports System.Windows.Input

Public Class WinAbout

    ''' <summary>
    ''' Translation, axis and angle live across ticks, so input accumulates; a held key moves 0.1
    ''' per 50 ms tick, about 2 units per second.
    ''' </summary>
    Dim translate1 As New Vector3D With {.X = 0, .Y = 0, .Z = 0}
    Dim axis1 As New Vector3D With {.X = 0.5, .Y = 0.5, .Z = 0.5}
    Dim angle1 As Double
    Private WithEvents t1 As New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(50)}


    Private Sub Grid1_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Grid1.PreviewMouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub W8btn1_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles W8btn1.PreviewMouseLeftButtonUp
        Me.Close()
    End Sub

    Private Sub t1_tick() Handles t1.Tick
        ' Both transforms start from the current state, so with no input the scene keeps its last
        ' pose.
        Dim tr1 As New TranslateTransform3D(translate1)
        Dim rt1 As New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))
        If Keyboard.PrimaryDevice.IsKeyDown(Key.A) Then
            translate1.Z -= 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.D) Then
            translate1.Z += 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.W) Then
            translate1.Y += 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.S) Then
            translate1.Y -= 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.Q) Then
            translate1.X += 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If

        If Keyboard.PrimaryDevice.IsKeyDown(Key.E) Then
            translate1.X -= 0.1
            tr1 = New TranslateTransform3D(translate1)
        End If


        ' Left wins over right when both are held; one left tick takes angle 0 to 2 and axis
        ' (0.5,0.5,0.5) to (0.6,0.4,0.6).
        If Mouse.PrimaryDevice.LeftButton = MouseButtonState.Pressed Then
            angle1 += 2
            axis1.X += 0.1
            axis1.Y -= 0.1
            axis1.Z += 0.1
            rt1 = New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))
        ElseIf Mouse.PrimaryDevice.RightButton = MouseButtonState.Pressed Then
            angle1 -= 2
            axis1.X -= 0.1
            axis1.Y += 0.1
            axis1.Z -= 0.1
            rt1 = New RotateTransform3D(New AxisAngleRotation3D(axis1, angle1), New Point3D(0, 0, 0))
        End If

        ' Translation is added before rotation, so a translated box swings around the origin
        ' instead of turning in place.
        Dim tt1 As New Transform3DGroup
        tt1.Children.Add(tr1)
        tt1.Children.Add(rt1)
        Me.box3d.Transform = tt1
        ' btn3d follows only the angle, always about the Y axis, ignoring translation and the
        ' changing axis.
        Me.btn3d.Transform = New RotateTransform3D(New AxisAngleRotation3D(New Vector3D(0, 1, 0), angle1), New Point3D(0, 0, 0))

    End Sub

    Private Sub WinAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        t1.Start()
        With TxtAboutTitle

            .Text &= My.Application.Info.ProductName & My.Application.Info.Version.ToString
        End With
    End Sub

    Private Sub WinAbout_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        t1.Stop()
    End Sub
End Class
