''' <summary>
''' Represents a location, whether it be the current location or a random location.
''' </summary>
Public Structure PathRequest
    ''' <summary>
    ''' A structure, so assigning it copies both ends.
    ''' </summary>
    Property PathStart As LocationType
    Property PathTarget As LocationType

    Public Sub New(Start As LocationType, Target As LocationType)
        PathStart = Start
        PathTarget = Target
    End Sub
End Structure

''' <summary>
''' Represents a way to communicate with the AI agent so that it can go request any information it wants.
''' </summary>
Public Class RequestEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Returns a copy of the structure; assign a whole new PathRequest to change either end.
    ''' </summary>
    Property PathRequest As PathRequest
    Public Sub New()
        ' Both ends default to None.
        Me.New(New PathRequest() With { _
            .PathStart = LocationType.None, _
            .PathTarget = LocationType.None _
        })
    End Sub

    Public Sub New(Target As LocationType)
        ' Only the target is known; the start stays None.
        Me.New(New PathRequest() With { _
            .PathStart = LocationType.None, _
            .PathTarget = Target _
        })
    End Sub

    Public Sub New(request As PathRequest)
        PathRequest = request
    End Sub
End Class
