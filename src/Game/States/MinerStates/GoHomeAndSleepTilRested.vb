Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.MinerStates
   Public Class GoHomeAndSleepTilRested : Inherits State(Of Miner)
      Private Shared _Instance As New GoHomeAndSleepTilRested

      Private Sub New()
      End Sub

      Public Shared ReadOnly Property Instance As GoHomeAndSleepTilRested
         Get
            Return _Instance
         End Get
      End Property

      Public Overrides Sub Enter(p As Miner)
         ' if not already there, make tracks for home
         p.ChangeDestination(LocationType.Shack)
      End Sub

      ''' <summary>
      ''' Each update at the shack either rests him by one fatigue point or sends him back to the
      ''' mine.
      ''' </summary>
      Public Overrides Sub Execute(p As Miner)
         'if he is at the shack, sleep.
         If p.Location = LocationType.Shack Then
            'Let the wife know he is home
            MessageDispatcher.Instance.DispatchMessage(MessageDispatcher.SEND_MSG_IMMEDIATELY, p.UniqueID, EntityType.em_Wife, messageType.Msg_HiHoneyImHome, MessageDispatcher.NO_ADDITIONAL_INFO)

            ' Rest continues until fatigue drops to 5 or below. Fatigue 8, for example, takes
            ' three updates.
            If Not p.Fatigued Then
               p.StateMachine.ChangeState(EnterMineAndDigForNugget.Instance)
            Else
               p.DecreaseFatigue()
            End If
         End If
      End Sub

      Public Overrides Sub [Exit](p As Miner)
      End Sub

      ''' <summary>
      ''' This is the only miner state shown that reacts to StewReady.
      ''' </summary>
      Public Overrides Function OnMessage(pMiner As Miner, msg As Telegram) As Boolean
         Select Case msg.Message

            Case messageType.Msg_StewReady 'Stew is ready, lets eat it
               'change state to eat stew
               pMiner.StateMachine.ChangeState(EatStew.Instance)

               Return True
         End Select
         Return False
      End Function
   End Class
End Namespace
