' Base for sprites that take telegrams: it holds each entity's id, a shared next-id counter, and a
' shared Random that states draw from.
Imports System.ComponentModel

Namespace Game.Entities
	Public MustInherit Class Entity : Inherits Sprite
		Private _UniqueID As Integer

		Public MustOverride Function HandleMessage(msg As Telegram) As Boolean
		Private Shared _NextID As Integer = 0

		Private Shared _Random As New Random()

		Shared ReadOnly Property NextID As Integer
			Get
				Return _NextID
			End Get
		End Property

		Friend Shared ReadOnly Property Random As Random
			Get
				If _Random Is Nothing Then
					_Random = New Random(DateTime.Now.Millisecond)
				End If
				Return _Random
			End Get
		End Property

		Public Property UniqueID As Integer
			Get
				Return _UniqueID
			End Get
			Set
				_UniqueID = Value
				' Assigning an id moves NextID to one past it. For example, 7 gives 8, even when
				' that lowers the counter. The constructor writes the field directly and leaves
				' NextID alone.
				_NextID = _UniqueID + 1
			End Set
		End Property

		Protected Sub New(id As Integer)
			_UniqueID = id
		End Sub
	End Class
End Namespace
