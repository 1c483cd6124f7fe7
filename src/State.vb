' Abstract base for Miner states, each carrying a console color and enter, execute and exit hooks.
Imports System.ConsoleColor


Public MustInherit Class State
    Public Property Color As ConsoleColor
    Public MustOverride Sub Enter(p As Miner)
    Public MustOverride Sub Execute(p As Miner)
    Public MustOverride Sub [Exit](p As Miner)
    ''' <summary>
    ''' Does nothing unless a subclass overrides it.
    ''' </summary>
    Public Overridable Sub Dispose()
    End Sub
End Class
