Imports System.Runtime.CompilerServices

Module Extensions
    ''' <summary>
    ''' True where the point lies at (x, y).
    ''' </summary>
    <Extension()>
    Function IsAt(p As Point, x As Integer, y As Integer) As Boolean
        Return p.X = x AndAlso p.Y = y
    End Function
End Module
