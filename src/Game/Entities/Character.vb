' Moves a character's sprite along a path of map points, one step per 20-frame tick, and records
' which LocationType it has reached. ChangeDestination sets the target and gets a path and a
' destination point from MapManager. Update dequeues points until the sprite stands on that
' destination, then sets Location to the target and arms a 25-tick wait. States poll Location to
' tell when the character has arrived.
Imports System.ComponentModel

Namespace Game.Entities
   Public MustInherit Class Character : Inherits Entity

      Private _Path As New Queue(Of Point)
      Private HasArrived As Boolean = False
      Private _TargetLocation As LocationType = LocationType.None
      Private _Location As LocationType = LocationType.None
      Private _MoveTimer As Integer = 0
      Private _WaitTime As Integer = 0

      Protected Property Destination As Point
      Public ReadOnly Property Location As LocationType
         Get
            Return _Location
         End Get
      End Property

      Protected Sub New(id As Integer, StartLocation As LocationType)
         MyBase.New(id)

         _Location = StartLocation

         ' The first ChangeDestination replaces this target. Until then the path is empty, so
         ' Update moves nothing.
         _TargetLocation = LocationType.Goldmine
         ' The sprite starts on the door of StartLocation, where Location says it is.
         _Destination = MapManager.Instance.RequestDestination(StartLocation)
         X = _Destination.X
         Y = _Destination.Y

      End Sub

      Public Overrides Function HandleMessage(msg As Telegram) As Boolean
         Return False
      End Function

      Public Overrides Sub Update()
         MyBase.Update()

         _MoveTimer += 1
         ' The step runs when _MoveTimer is a multiple of 20. A move resets the timer to 0, so the
         ' next step comes 20 frames later.
         If Not HasArrived AndAlso _MoveTimer Mod 20 = 0 Then 'only move every 20 frames
            If _WaitTime <= 0 Then
               If _Path.Count > 0 Then 'We have more distance to go 
                  Dim p As Point = _Path.Dequeue
                  ' A dequeued point equal to the default Point is dropped without moving and
                  ' without resetting the timer.
                  If p <> Nothing Then
                     X = p.X
                     Y = p.Y
                     If Destination.IsAt(X, Y) Then
                        HasArrived = True
                        ' This wait only counts down once ChangeDestination clears HasArrived, at
                        ' one per 20-frame tick. That holds the next walk back about 500 frames.
                        _WaitTime = 25
                        _Location = _TargetLocation
                     End If
                     _MoveTimer = 0
                  End If
               Else ' No reason to move Already at location

               End If

            Else
               _WaitTime -= 1
            End If
         End If
      End Sub

      <Description("Alter the velocity of the specified sprite to go toward a specified location.  Force is how hard to push the sprite in tenths of a pixel per frame per frame")>
      Private Sub PushTowardPoint(Target As Point, Force As Integer)
         ' Steps Force/10 pixels along the unit direction, truncated toward zero. For example, an
         ' offset of (30,40) with Force 50 gives distance 50 and a step of (3,4).
         Dim desiredX As Double = Target.X - X
         Dim desiredY As Double = Target.Y - Y

         Dim distance As Double = Math.Sqrt(desiredX * desiredX + desiredY * desiredY)

         If distance > 0 Then
            desiredX = desiredX * Force / distance / 10
            desiredY = desiredY * Force / distance / 10
            X += CInt(Fix(desiredX))
            Y += CInt(Fix(desiredY))
         End If
      End Sub

      Sub ChangeDestination(TargetType As LocationType)
         HasArrived = False
         _TargetLocation = TargetType
         ' When already at the target, the path is left untouched and Location already matches for
         ' the states' checks. Walking away from it, a new path leads back.
         If _Location <> TargetType OrElse _Path.Count > 0 Then
            ' The path starts from _Location, which is the last place reached, not from the
            ' sprite's current point.
            _Path = MapManager.Instance.RequestPath(_Location, TargetType)
            _Destination = MapManager.Instance.RequestDestination(TargetType)
         End If
      End Sub

   End Class
End Namespace
