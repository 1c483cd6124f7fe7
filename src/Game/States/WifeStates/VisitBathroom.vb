' Detour state for a wife that returns her to the state she came from; entering, exiting and
' messages do nothing here.
Imports WestWorld.Game.Entities

Namespace Game.States.WifeStates
    Public Class VisitBathroom
        Inherits State(Of Wife)

        Private Shared _Instance As VisitBathroom = New VisitBathroom()
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As VisitBathroom
            Get
                Return _Instance
            End Get
        End Property

        Public Overrides Sub Execute(p As Wife)
            ' ChangeState already ran Enter, so this Execute comes on the very next update and the
            ' detour lasts one update.
            p.StateMachine.RevertToPreviousState()
        End Sub

        Public Overrides Sub [Exit](p As Wife)
        End Sub

        Public Overrides Sub Enter(p As Wife)
        End Sub

        Public Overrides Function OnMessage(p As Wife, msg As Telegram) As Boolean
            Return False
        End Function

    End Class
End Namespace
