' Base for one behaviour an owner of type T can be in: a machine calls Enter once, Execute on each
' later update, Exit on leaving, and OnMessage for telegrams.
Imports WestWorld.Game.Entities

Namespace Game.States
    Public MustInherit Class State(Of T)
        Public MustOverride Sub Enter(p As T)
        Public MustOverride Sub Execute(p As T)
        Public MustOverride Sub [Exit](p As T)

        Public Property Initialized As Boolean
        Public Property Color As ConsoleColor

        Public Overridable Sub Dispose()
        End Sub

        Public Overridable Function OnMessage(p As T, msg As Telegram) As Boolean
            Return False
        End Function
    End Class
End Namespace
