' Wife's global state, run alongside whichever state is current. On each update it may send her to
' the bathroom. When the home-coming telegram arrives, it switches her to cooking.
Imports WestWorld.Game.Entities

Namespace Game.States.WifeStates
    Public Class WifesGlobalState
        Inherits State(Of Wife)

        Private Shared _Instance As WifesGlobalState = New WifesGlobalState()
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As WifesGlobalState
            Get
                Return _Instance
            End Get
        End Property

        Public Overrides Sub Execute(p As Wife)
            ' Next(0, 100) yields 0 to 99, so 0 through 10 match, about 11 updates in 100; the
            ' Compare check stops re-entering the bathroom while she is already there.
            If Entity.Random.Next(0, 100) <= 10 AndAlso Not p.StateMachine.Compare(VisitBathroom.Instance) Then
                p.StateMachine.ChangeState(VisitBathroom.Instance)
            End If
        End Sub

        Public Overrides Sub [Exit](p As Wife)
        End Sub

        Public Overrides Sub Enter(p As Wife)
        End Sub

        Public Overrides Function OnMessage(p As Wife, msg As Telegram) As Boolean
            ' Only HiHoneyImHome is handled here. Any other value returns False, meaning the message
            ' is unhandled.
            Select Case msg.Message
                Case messageType.Msg_HiHoneyImHome
                    p.StateMachine.ChangeState(CookStew.Instance)
                    Return True
            End Select
            Return False
        End Function
    End Class
End Namespace
