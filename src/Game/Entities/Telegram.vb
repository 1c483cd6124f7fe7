' A message passed between entities: Sender and Receiver are entity ids, Message is a messageType
' code, and DispatchTime is when a delayed message falls due. The constructor sets all five
' fields.
Namespace Game.Entities
   Public Class Telegram

      Public Property DispatchTime As Double
      Public Property Sender As Integer
      Public Property Receiver As Integer
      Public Property Message As Integer
      Public Property ExtraInfo As Integer

      Public Sub New(inTime As Double, inSender As Integer, inReceiver As Integer, inMessage As Integer, inExtraInfo As Integer)
         _DispatchTime = inTime
         _Sender = inSender
         _Receiver = inReceiver
         _Message = inMessage
         _ExtraInfo = inExtraInfo
      End Sub

   End Class
End Namespace
