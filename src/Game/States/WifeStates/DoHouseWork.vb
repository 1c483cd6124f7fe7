' The wife's default state. Enter sends her to the shack, Execute draws a random task number on
' each update, and OnMessage returns False for every telegram.
Imports WestWorld.Game.Entities
Imports WestWorld.Game.States

Namespace Game.States.WifeStates
   Public Class DoHouseWork : Inherits State(Of Wife)
      Private Shared _Instance As New DoHouseWork()
      Private Sub New()
      End Sub

      Public Shared ReadOnly Property Instance As DoHouseWork
         Get
            Return _Instance
         End Get
      End Property

      Public Overrides Sub Enter(p As Wife)
         ' if not already there, make tracks for home
         p.ChangeDestination(LocationType.Shack)
      End Sub

      Public Overrides Sub Execute(p As Wife)
         ' Random.Next excludes its upper bound, so this yields 0 or 1.
         Dim Task As Integer = Entity.Random.Next(0, 2)
         Select Case Task
            Case 0 ' Do random cleanliness

            Case 1

            Case 2

         End Select
      End Sub

      Public Overrides Sub [Exit](p As Wife)
      End Sub

      Public Overrides Function OnMessage(p As Wife, msg As Telegram) As Boolean
         Return False
      End Function
   End Class
End Namespace
