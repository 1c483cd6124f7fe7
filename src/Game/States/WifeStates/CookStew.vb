Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.WifeStates
	''' <summary>
	''' A cooking state that sets a self-addressed StewReady reminder, then relays it to the miner
	''' when it arrives.
	''' </summary>
	Public Class CookStew : Inherits State(Of Wife)
		Private Shared _Instance As New CookStew()

		Private Sub New()
		End Sub

		Public Shared ReadOnly Property Instance As CookStew
			Get
				Return _Instance
			End Get
		End Property

		Public Overrides Sub Enter(p As Wife)
		End Sub

		Public Overrides Sub Execute(p As Wife)
			'if not already cooking put the stew in the oven
			If Not p.Cooking Then
				'Remind herself when the stew is cooked
				MessageDispatcher.Instance.DispatchMessage(1.5, p.UniqueID, p.UniqueID, messageType.Msg_StewReady, MessageDispatcher.NO_ADDITIONAL_INFO)

				' Without this flag, every update would queue another reminder.
				p.Cooking = True
			End If
		End Sub

		Public Overrides Sub [Exit](p As Wife)
		End Sub

		Public Overrides Function OnMessage(p As Wife, inTelegram As Telegram) As Boolean
			Select Case inTelegram.Message
				Case messageType.Msg_StewReady
					' Let hubby know the stew is ready
					MessageDispatcher.Instance.DispatchMessage(MessageDispatcher.SEND_MSG_IMMEDIATELY, p.UniqueID, EntityType.em_Miner, messageType.Msg_StewReady, MessageDispatcher.NO_ADDITIONAL_INFO)

					' Clearing the flag lets the next cooking round set a new reminder.
					p.Cooking = False

					' Back to work
					p.StateMachine.ChangeState(DoHouseWork.Instance)

					Return True

			End Select 'end switch

			Return False
		End Function
	End Class
End Namespace
