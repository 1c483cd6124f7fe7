Imports System.Drawing

''' <summary>
''' Represents an easy way for AI agents to reference important parts of this program without having
''' to re-invent the wheel for their navigational needs.
''' </summary>
Friend NotInheritable Class MapManager
    Private _Path As New Queue(Of Point)
    Private _Locations As Dictionary(Of LocationType, Point)

    Public Property Matrix As Integer(,)

    ''' <summary>
    ''' Created on first access; the private constructor makes this the only instance.
    ''' </summary>
    Private Shared _Instance As MapManager = Nothing
    Friend Shared ReadOnly Property Instance() As MapManager
        Get
            If _Instance Is Nothing Then
                _Instance = New MapManager()
            End If

            Return _Instance
        End Get
    End Property

    Private Sub New()

    End Sub

    Private Sub InitializeMatrix()
        For i As Integer = 0 To MapSize.Width - 1
            For j As Integer = 0 To MapSize.Height - 1
                ' Every cell starts at 2000; sidewalk tiles later become 0 and doors 1, so all
                ' other cells keep 2000.
                Matrix(i, j) = 2000
            Next
        Next
    End Sub

    Public Function Databind(input As String) As TiledBasic.TmxMap
        Dim Map As New TiledBasic.TmxMap(input)

        If Map Is Nothing Then
            Throw New ApplicationException()
        End If

        TileSize = Map.TileWidth
        MapSize = New Size(Map.Width, Map.Height)

        ' Indexed as (x, y), width first, matching how tiles and doors are written.
        Matrix = New Integer(MapSize.Width - 1, MapSize.Height - 1) {}
        _Locations = New Dictionary(Of LocationType, Point)

        ' Must run after MapSize is set and before the layers are read, or it would overwrite the
        ' sidewalks and doors.
        InitializeMatrix()
        Databind(Map)

        Return Map
    End Function

    Private Sub Databind(map As TiledBasic.TmxMap)
        'Get the current layer
        For Each layer As TiledBasic.TmxLayer In map.Layers
            ' Contains is case-sensitive and matches any layer whose name includes "sidewalks".
            If layer.Name.Contains("sidewalks") Then
                For Each tile As TiledBasic.TmxLayerTile In layer.Tiles
                    If tile.Gid > 0 Then
                        'We found an open area
                        Matrix(tile.X, tile.Y) = 0
                    End If
                Next
            End If
        Next
        For Each group As TiledBasic.TmxObjectGroup In map.ObjectGroups
            If group.Name.Contains("Doors") Then
                For Each tmxObject As TiledBasic.TmxObject In group.Objects
                    'We found a door
                    Dim ObjectName As String = tmxObject.Name
                    Dim loc As LocationType = LocationType.None
                    ' Door pixel positions become tile indexes, clamped into the map.
                    Dim ipt As Point = ConvertIntToIndex(New PointF(tmxObject.X, tmxObject.Y))
                    ' Parse throws if a door's name is not a LocationType member, and Add throws
                    ' on a repeated door name.
                    loc = CType([Enum].Parse(GetType(LocationType), ObjectName), LocationType)
                    _Locations.Add(loc, ipt)
                    ' Doors are written after sidewalks, so a door on a sidewalk tile keeps the
                    ' value 1.
                    Matrix(ipt.X, ipt.Y) = 1
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Implements the A* Path Finding search algorithm.
    ''' </summary>
    ''' <param name="pathStart">The start of the path.</param>
    ''' <param name="pathTarget">The end of the path.</param>
    ''' <returns>A list of points (path) from the starting point to the end point.</returns>
    Public Function RequestPath(pathStart As LocationType, pathTarget As LocationType) As Queue(Of Point)
        ' Throws KeyNotFoundException if either location has no door on the map.
        Dim start = _Locations(pathStart)
        Dim [end] = _Locations(pathTarget)
        ' Each call returns a new queue, and it stays empty when no path is found.
        _Path = New Queue(Of Point)
        Dim coordinates = PathNode.FindPath(Matrix, start, [end])

        If coordinates IsNot Nothing Then
            Dim result As New List(Of Point)(coordinates)

            For i As Integer = 0 To result.Count - 1
                'Convert the points to in-game points
                _Path.Enqueue(ConvertIndexToInt(result(i)))
            Next

        End If
        Return _Path
    End Function

    Public Function ConvertIndexToInt(index As Point) As Point
        ' The tile centre in pixels; with TileSize 32, index (3, 5) gives (112, 176).
        Return New Point(index.X * TileSize + (TileSize / 2), index.Y * TileSize + (TileSize / 2))
    End Function

    Public Function ConvertIntToIndex(num As PointF) As Point
        ' The tile that holds the pixel; with TileSize 32, both its corner (96, 160) and its centre
        ' (112, 176) give (3, 5), the inverse of ConvertIndexToInt. Fix truncates toward zero
        ' before clamping.
        Dim dx As Integer = CInt(Fix(num.X / TileSize))
        Dim dy As Integer = CInt(Fix(num.Y / TileSize))
        If dx >= MapSize.Width Then
            dx = MapSize.Width - 1
        End If

        If dy >= MapSize.Height Then
            dy = MapSize.Height - 1
        End If

        If dx < 0 Then
            dx = 0
        End If

        If dy < 0 Then
            dy = 0
        End If

        Return New Point(dx, dy)
    End Function

    Public Function RequestDestination(pathTarget As LocationType) As Point
        Return ConvertIndexToInt(_Locations(pathTarget))
    End Function

    Public Function RequestRandom(pathStart As LocationType) As Point
        Dim R = New Random()
        Dim DestinationInt As Integer = 0

        Do
            ' Redraws until the pick differs from the start location's numeric value.
            DestinationInt = R.Next(0, _Locations.Count)
        Loop While DestinationInt = CInt(pathStart)

        ' The number is cast straight to LocationType; RequestDestination throws if no door has
        ' that value.
        Return RequestDestination(DirectCast(DestinationInt, LocationType))
    End Function
End Class
