' A miner whose behaviour is driven by a StateMachine(Of Miner), starting at the shack in
' GoHomeAndSleepTilRested. Update runs the Character movement first and then the current state, so
' a state sees an arrival in the same frame. States read and change the gold, wealth, thirst and
' fatigue counters through the predicates here. Telegrams are passed straight to the state
' machine.
Imports WestWorld.Game.States
Imports WestWorld.Game.States.MinerStates

Namespace Game.Entities
   Public Class Miner : Inherits Character

      Public Property StateMachine As StateMachine(Of Miner)
      Public Property GoldCarried As Integer
      Public Property Wealth As Integer
      Private _Thirst As Integer
      Private _Fatigue As Integer

      Public Sub New(id As Integer)
         MyBase.New(id, LocationType.Shack)
         Image = New Bitmap("Male.png")
         Initialize()
      End Sub

      ''' <summary>
      ''' Resets every counter and builds a new state machine, so calling it again drops the current
      ''' state.
      ''' </summary>
      Public Overrides Sub Initialize()
         FrameDirection = 1
         FrameCount = 3
         _GoldCarried = 0
         _Wealth = 0
         _Thirst = 0
         _Fatigue = 0
         _StateMachine = New StateMachine(Of Miner)(Me)
         _StateMachine.Current = GoHomeAndSleepTilRested.Instance
      End Sub

      Public Overrides Sub Update()
         MyBase.Update()
         _StateMachine.Update()
      End Sub

      Public Function PocketsFull() As Boolean
         Return _GoldCarried >= Constants.MaxNuggets
      End Function

      Public Function Fatigued() As Boolean
         ' Strictly greater: fatigue must reach TirednessThreshold + 1 to count as fatigued.
         ' PocketsFull and Thirsty use >= instead.
         Return _Fatigue > Constants.TirednessThreshold
      End Function

      Public Sub DecreaseFatigue()
         _Fatigue -= 1
      End Sub

      Public Sub IncreaseFatigue()
         _Fatigue += 1
      End Sub

      Public Sub IncreaseThirst()
         _Thirst += 1
      End Sub

      Public Function Thirsty() As Boolean
         Return _Thirst >= Constants.ThirstLevel
      End Function

      Public Sub BuyAndDrinkAWhiskey()
         _Thirst = 0
         ' Each drink costs 2 with no floor; for example, Wealth 1 becomes -1.
         _Wealth -= 2
      End Sub

      Public Overrides Function HandleMessage(msg As Telegram) As Boolean
         Return _StateMachine.HandleMessage(msg)
      End Function

   End Class
End Namespace
