Imports WestWorld.Game.Entities
Imports System.Collections.Generic

Namespace Game
	Public Class MessageDispatcher
		Public Const SEND_MSG_IMMEDIATELY = 0.0
		Public Const NO_ADDITIONAL_INFO = 0

		Private Shared _Instance As New MessageDispatcher


		''' <summary>
		''' A HashSet keeps no dispatch order. Telegram does not override equality, so every
		''' telegram is a distinct entry.
		''' </summary>
		Private PriorityQ As New HashSet(Of Telegram)

		Private Sub New()
		End Sub

		Public Shared ReadOnly Property Instance As MessageDispatcher
			Get
				Return _Instance
			End Get
		End Property

		Private Sub Discharge(pReceiver As Entity, telegram As Telegram)
			If Not pReceiver.HandleMessage(telegram) Then
			End If
		End Sub

		Public Sub DispatchMessage(delay As Double, sender As Integer, receiver As Integer, msg As Integer, ExtraInfo As Integer)
			' Get the entity receiving the message
			Dim pSender As Entity = EntityManager.Instance.GetEntityFromID(sender)
			Dim pReceiver = EntityManager.Instance.GetEntityFromID(receiver)

			'Make sure receiver is valid
			If pReceiver Is Nothing Then Return

			' Immediate telegrams keep a DispatchTime of 0.
			Dim telegram As New Telegram(0, sender, receiver, msg, ExtraInfo)

			' A zero or negative delay is handled at once, inside the caller's own update.
			If delay <= 0.0 Then
				Discharge(pReceiver, telegram)
			Else
				telegram.DispatchTime = Timer.Instance.CurrentTime + delay

				' Enter the telegram in the queue
				PriorityQ.Add(telegram)
			End If
		End Sub

		Public Sub DispatchDelayedMessages()
			Dim CurrentTime As Double = Timer.Instance.CurrentTime
			' A copy is walked, so removing a delivered telegram leaves the others in place.
			With PriorityQ.ToList()
				For cTeleg As Integer = 0 To .Count - 1
					' A telegram is delivered only once CurrentTime is strictly past its
					' DispatchTime.
					If .ElementAtOrDefault(cTeleg).DispatchTime < CurrentTime AndAlso .ElementAtOrDefault(cTeleg).DispatchTime >= 0 Then
						' Read the telegram from the front of the queue 
						Dim telegram As Telegram = .ElementAtOrDefault(cTeleg)

						' Find the recipient 
						Dim pReceiver As Entity = EntityManager.Instance.GetEntityFromID(telegram.Receiver)

						' Send the telegram to the recipient 
						Discharge(pReceiver, telegram)
						' The telegram is removed only after its receiver has handled it.
						PriorityQ.Remove(telegram)
					End If
				Next cTeleg
			End With
		End Sub
	End Class
End Namespace
