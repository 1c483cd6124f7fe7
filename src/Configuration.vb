Imports System.Drawing

''' <summary>
''' Game configuration for various settings that other classes reference.
''' </summary>
Module Configuration
    Public TileSize As Integer
    Public MapSize As Size

    ''' <summary>
    ''' X and Y are the camera offset; Utility.UpdateCamera changes them and raises the new values.
    ''' </summary>
    Public X As Single = 0.0F
    Public Y As Single = 24.0F

    Public FPS As Integer = 30
    Public ScrollSpeed As Single = 500.0F
End Module
