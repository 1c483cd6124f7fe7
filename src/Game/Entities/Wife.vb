' A wife who starts at the shack with DoHouseWork as her current state and WifesGlobalState as her
' global state. Update moves the sprite and then runs the state machine, and HandleMessage hands
' each telegram to it.
Imports WestWorld.Game.States
Imports WestWorld.Game.States.WifeStates

Namespace Game.Entities
   Public Class Wife : Inherits Character

      Public Property StateMachine As StateMachine(Of Wife)
      Public Property Cooking As Boolean

      Public Sub New(id As Integer)
         MyBase.New(id, LocationType.Shack)
         Image = New Bitmap("Female.png")
         Initialize()
      End Sub

      Public Overrides Sub Initialize()
         FrameDirection = 1
         FrameCount = 3
         ' Re-running Initialize builds a fresh machine and discards the earlier states.
         _StateMachine = New StateMachine(Of Wife)(Me)
         _StateMachine.Current = DoHouseWork.Instance
         _StateMachine.Global = WifesGlobalState.Instance
      End Sub

      Public Overrides Sub Update()
         MyBase.Update()
         _StateMachine.Update()
      End Sub

      Public Overrides Function HandleMessage(msg As Telegram) As Boolean
         Return _StateMachine.HandleMessage(msg)
      End Function

   End Class
End Namespace
