' A miner state that walks him to the saloon. Once there and thirsty, he drinks, then goes home if
' Wealth has reached ComfortLevel, or else back to the mine.
Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.MinerStates
	Public Class QuenchThirst : Inherits State(Of Miner)

		Private Shared _Instance As New QuenchThirst()

		Private Sub New()
		End Sub

		Public Shared ReadOnly Property Instance As QuenchThirst
			Get
				Return _Instance
			End Get
		End Property

		Public Overrides Sub Enter(p As Miner)
			' Change Location 
			p.ChangeDestination(LocationType.Saloon)
		End Sub

		Public Overrides Sub Execute(p As Miner)
			If p.Location = LocationType.Saloon Then

				If p.Thirsty() Then
					p.BuyAndDrinkAWhiskey()
					' If enough money then go home
					If p.Wealth >= Constants.ComfortLevel Then
						p.StateMachine.ChangeState(GoHomeAndSleepTilRested.Instance)
					Else
						p.StateMachine.ChangeState(EnterMineAndDigForNugget.Instance)
					End If
				End If
			End If
		End Sub

		Public Overrides Sub [Exit](p As Miner)
		End Sub

	End Class
End Namespace
