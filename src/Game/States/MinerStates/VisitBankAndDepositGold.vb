Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.MinerStates
	Public Class VisitBankAndDepositGold : Inherits State(Of Miner)
		Private Shared _Instance As New VisitBankAndDepositGold()

		Private Sub New()
		End Sub

		Public Shared ReadOnly Property Instance As VisitBankAndDepositGold
			Get
				Return _Instance
			End Get
		End Property

		Public Overrides Sub Enter(p As Miner)
			' Change Location
			p.ChangeDestination(LocationType.Bank)
		End Sub

		Public Overrides Sub Execute(p As Miner)
			' The deposit happens only on arrival at the bank.
			If p.Location = LocationType.Bank Then
				' Deposit the gold.
				p.Wealth += p.GoldCarried

				' This resets after adding, so carried gold is counted exactly once.
				p.GoldCarried = 0

				' Wealthy enough to have a well earned rest?
				If p.Wealth >= Constants.ComfortLevel Then
					' Yes, home we go then
					p.StateMachine.ChangeState(GoHomeAndSleepTilRested.Instance)
				Else
					' No, so get back to work to get more gold
					p.StateMachine.ChangeState(EnterMineAndDigForNugget.Instance)
				End If
			End If
		End Sub

		Public Overrides Sub [Exit](p As Miner)

		End Sub

		Public Overrides Function OnMessage(p As Miner, msg As Telegram) As Boolean
			Return False
		End Function

	End Class
End Namespace
