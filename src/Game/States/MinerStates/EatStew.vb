' A miner state that sends him home and, once Location is Shack, reverts the machine to its
' previous state. GoHomeAndSleepTilRested switches here when it gets StewReady.
Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.MinerStates
	Public Class EatStew : Inherits State(Of Miner)
		Private Shared _Instance As New EatStew

		Private Sub New()
		End Sub

		Public Shared ReadOnly Property Instance As EatStew
			Get
				Return _Instance
			End Get
		End Property

		Public Overrides Sub Enter(p As Miner)
			'if not already there, make tracks for home
			p.ChangeDestination(LocationType.Shack)
		End Sub

		Public Overrides Sub Execute(p As Miner)
			If p.Location = LocationType.Shack Then
				' If he is already at the shack with no path left, ChangeDestination leaves the
				' path alone, so this reverts on the next update.
				p.StateMachine.RevertToPreviousState()
			End If
		End Sub

		Public Overrides Sub [Exit](p As Miner)
		End Sub

		Public Overrides Function OnMessage(p As Miner, msg As Telegram) As Boolean
			Return False
		End Function

	End Class
End Namespace
