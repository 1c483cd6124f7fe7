''' <summary>
''' Groups four fixed integer limits and thresholds as compile-time constants.
''' </summary>
Public Class Constants
    Public Const ComfortLevel As Integer = 5
    Public Const MaxNuggets As Integer = 3
    Public Const ThirstLevel As Integer = 5
    Public Const TirednessThreshold As Integer = 5
End Class
