Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.MinerStates
	''' <summary>
	''' The miner digs one nugget per update while standing at the goldmine.
	''' </summary>
	Public Class EnterMineAndDigForNugget : Inherits State(Of Miner)
		Private Sub New()
		End Sub

		Private Shared _Instance As New EnterMineAndDigForNugget()

		Public Shared ReadOnly Property Instance As EnterMineAndDigForNugget
			Get
				Return _Instance
			End Get
		End Property

		Public Overrides Sub Enter(p As Miner)
			' Change Location 
			p.ChangeDestination(LocationType.Goldmine)
		End Sub

		Public Overrides Sub Execute(p As Miner)
			If p.Location = LocationType.Goldmine Then

				' The miner digs for gold until his pockets are full. If
				' he gets thirsty during his digging he packs up work for a while and 
				' changes state to go to the saloon for a whiskey.
				p.GoldCarried += 1

				' Increase the thirst and fatigue levels
				p.IncreaseThirst()
				' Each dig raises thirst and fatigue by one. Five digs therefore make him thirsty,
				' and six make him fatigued.
				p.IncreaseFatigue()

				' If enough gold mined, go and put it in the bank.
				If p.PocketsFull Then
					p.StateMachine.ChangeState(VisitBankAndDepositGold.Instance)
				End If

				' If thirsty, go and get a whiskey.
				If p.Thirsty() Then
					' This check runs after the bank check. When both hold in one update, the
					' saloon wins, and he leaves still carrying his gold.
					p.StateMachine.ChangeState(QuenchThirst.Instance)
				End If
			End If
		End Sub

		Public Overrides Sub [Exit](p As Miner)
		End Sub

	End Class
End Namespace
