Imports System.Drawing
Module Utility
    Delegate Sub CameraUpdatingHandler(dx As Single, dy As Single)
    Public Event TriggerCameraUpdate As CameraUpdatingHandler

    ''' <summary>
    ''' Tracks the location of the mouse to see if it goes near an edge. If so, it will scroll the screen.
    ''' </summary>
    ''' <param name="MousePoint">The current mouse point.</param>
    ''' <param name="Width">The width of the screen.</param>
    ''' <param name="Height">The height of the screen.</param>
    ''' <param name="dt">The difference in time between now and the last time the game updated.</param>
    Sub UpdateCamera(MousePoint As Point, Width As Integer, Height As Integer, dt As Long)
        ' A non-positive dt scrolls nothing.
        If dt <= 0 Then
            dt = 0
        End If

        ' If we are near the left edge of the screen
        If MousePoint.X <= 10 Then
            ' ScrollSpeed is in pixels a second and dt in milliseconds; with speed 500 and dt 20 it
            ' moves 10.
            X += CInt(Fix(ScrollSpeed * dt / 1000))
        End If

        ' If we are near the right edge of the screen
        If MousePoint.X >= Width - 10 Then
            X -= CInt(Fix(ScrollSpeed * dt / 1000))
        End If

        ' If we are near the top edge of the screen
        If MousePoint.Y <= 10 Then
            Y += CInt(Fix(ScrollSpeed * dt / 1000))
        End If

        ' If we are near the bottom edge of the screen
        If MousePoint.Y >= Height - 10 Then
            Y -= CInt(Fix(ScrollSpeed * dt / 1000))
        End If
        ' Raised once after all four edges are checked, even when nothing moved.
        RaiseEvent TriggerCameraUpdate(Configuration.X, Configuration.Y)
    End Sub
End Module
