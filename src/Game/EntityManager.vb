' A single shared registry that maps UniqueID to Entity, so message senders can look up receivers
' by id.
Imports System.Collections.Generic
Imports WestWorld.Game.Entities

Namespace Game
	Public Class EntityManager
		Private _EntityMap As Dictionary(Of Integer, Entity)

		Private Shared _Instance As New EntityManager

		Private Sub New()
			_EntityMap = New Dictionary(Of Integer, Entity)()
		End Sub

		Public Shared ReadOnly Property Instance As EntityManager
			Get
				Return _Instance
			End Get
		End Property

		Public Sub RegisterEntity(e As Entity)
			' Dictionary.Add throws on a duplicate key, so each registered entity needs its own
			' UniqueID.
			_EntityMap.Add(e.UniqueID, e)
		End Sub

		Public Function GetEntityFromID(id As Integer) As Entity
			' The indexer throws KeyNotFoundException for an id that is not registered; it does
			' not return Nothing.
			Return _EntityMap(id)
		End Function

		Public Sub RemoveEntity(p As Entity)
			_EntityMap.Remove(p.UniqueID)
		End Sub

		Public Sub Initialize()
			_EntityMap.Clear()
		End Sub
	End Class
End Namespace
