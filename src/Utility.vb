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
        ' A non-positive dt is replaced by the current tick count, so the scroll step rounds to
        ' zero.
        If dt <= 0 Then
            dt = DateTime.Now.Ticks
        End If

        ' If we are near the left edge of the screen
        If MousePoint.X <= 10 Then
            ' Step is ScrollSpeed / dt truncated; with speed 500 and dt 100 it moves 5, and any dt
            ' above 500 moves 0.
            X += CInt(Fix(ScrollSpeed / dt))
        End If

        ' If we are near the right edge of the screen
        If MousePoint.X >= Width - 10 Then
            X -= CInt(Fix(ScrollSpeed / dt))
        End If

        ' If we are near the top edge of the screen
        If MousePoint.Y <= 10 Then
            Y += CInt(Fix(ScrollSpeed / dt))
        End If

        ' If we are near the bottom edge of the screen
        If MousePoint.Y >= Height - 10 Then
            Y -= CInt(Fix(ScrollSpeed / dt))
        End If
        ' Raised once after all four edges are checked, even when nothing moved.
        RaiseEvent TriggerCameraUpdate(Configuration.X, Configuration.Y)
    End Sub
End Module
