''' <summary>
''' Holds a grid of tiles stored row by row in one list and answers queries about it, both in tile
''' coordinates and in window pixels. Tile-coordinate queries such as GetTile and the area, border,
''' radius and line enumerators index the list as y * width + x, and the area-style enumerators
''' clamp their bounds to the grid. Pixel queries go through RayCast, which traces a Bresenham line
''' and asks IsPointTraversable about each pixel. IsPointTraversable first removes the offset stored
''' by Update, then checks the tile's per-pixel solidity map. Drawing uses the same tileSize:
''' DrawTiles places each tile by its grid position, and Draw places the tileset image at the
''' offset.
''' </summary>
Public Class Scene

    ''' <summary>
    ''' Flat row-major storage, where the slot for column x and row y is y * horizontalTileCount +
    ''' x. Empty slots hold Nothing.
    ''' </summary>
    Private tiles As New List(Of Tile)
    Private horizontalTileCount As Integer = 32
    Private verticalTileCount As Integer = 32
    Private tileSize As Integer
    ''' <summary>
    ''' Pixel offset of the map in the window, set by Update and used by IsPointTraversable and
    ''' Draw.
    ''' </summary>
    Private X As Integer
    Private Y As Integer

    ''' <summary>
    ''' Width is the column count and Height is the row count, both in tiles rather than pixels.
    ''' </summary>
    ReadOnly Property Size As Size

    Sub New(horizontalTileCount As Integer, verticalTileCount As Integer, tileSize As Integer)
        Me.horizontalTileCount = horizontalTileCount
        Me.verticalTileCount = verticalTileCount
        Me.tileSize = tileSize
        Me.Size = New Size(horizontalTileCount, verticalTileCount)
        ' Pre-filling every slot with Nothing lets SetTile assign by index, because a List indexer
        ' cannot grow the list.
        Do While tiles.Count < horizontalTileCount * verticalTileCount
            tiles.Add(Nothing)
        Loop
    End Sub

    ''' <summary>
    ''' x must stay in 0 to width - 1, because a larger x lands in the next row instead of failing.
    ''' </summary>
    Sub SetTile(x As Integer, y As Integer, tile As Tile)
        tiles(y * horizontalTileCount + x) = tile
    End Sub

    ''' <summary>
    ''' A tile must already be set at (x, y), since an empty slot returns Nothing and the property
    ''' assignment fails.
    ''' </summary>
    Sub SetTileProperties(x As Integer, y As Integer, isExplored As Boolean)
        Me.GetTile(x, y).IsExplored = isExplored
    End Sub

    ''' <summary>
    ''' Takes the tile's column and row.
    ''' </summary>
    Function GetTile(x As Integer, y As Integer) As Tile
        Return tiles?(y * horizontalTileCount + x)
    End Function

    ''' <summary>
    ''' Inverse of IndexFor(x, y). With a width of 32, index 70 gives column 6 and row 2.
    ''' </summary>
    Function TileFor(index As Integer) As Tile
        Dim x = index Mod Me.Size.Width
        Dim y = index \ Me.Size.Width
        Return GetTile(x, y)
    End Function

    ''' <summary>
    ''' Like SetTileProperties, this needs a non-empty slot at (x, y).
    ''' </summary>
    Function IsWalkable(x As Integer, y As Integer) As Boolean
        Dim tile = GetTile(x, y)
        Return tile.IsWalkable
    End Function

    ''' <summary>
    ''' Returns the tile through Tile and reports True only the first time its index enters the set.
    ''' The index comes from the tile's own X and Y, and an empty slot throws ArgumentNullException.
    ''' </summary>
    Private Function AddToHashSet(hashSet As HashSet(Of Integer), x As Integer, y As Integer, ByRef Tile As Tile) As Boolean
        Tile = GetTile(x, y)
        Return hashSet.Add(Me.IndexFor(Tile))
    End Function

    Function IndexFor(x As Integer, y As Integer) As Integer
        Return y * Me.Size.Width + x
    End Function

    Function IndexFor(Tile As Tile) As Integer
        If Tile Is Nothing Then Throw New ArgumentNullException("Tile", "Tile cannot be null")
        Return Tile.Y * Me.Size.Width + Tile.X
    End Function

    Class RayCastingResult
        Property DoCollide As Boolean
        Property Position As Vector
    End Class

    ''' <summary>
    ''' Works in window pixels, not tiles. It returns the first pixel along the ray that
    ''' IsPointTraversable rejects, or DoCollide False with Position left unassigned when none is
    ''' found.
    ''' </summary>
    Function RayCast(ByVal position As Vector, ByVal direction As Vector, ByVal rayLength As Single) As RayCastingResult

        ' Result to return
        Dim result = New Scene.RayCastingResult()
        result.DoCollide = False

        ' Check if rayLength is zero and handle that case separately
        If rayLength = 0 Then
            ' With zero length, only the start pixel is tested.
            result.DoCollide = Not Me.IsPointTraversable(position.X, position.Y)
            result.Position = position
            Return result
        End If

        ' The destination position
        Dim destination = position + direction.GetNormalized() * rayLength

        ' Bresenham algorithm to check for each point while walking in the direction
        Dim points = BresenhamLine(position, destination)

        If points.Count = 0 Then Return result

        ' Finding out where to start the loop from
        Dim i = 0
        ' BresenhamLine orders its points by increasing driving axis, so the line may run from
        ' destination to position. In that case the walk starts at the last point and goes
        ' backwards.
        If Not points(0) = CType(position, Point) Then i = points.Count - 1

        Do

            ' Checking for each point
            Dim p As Point = points(i)

            ' The first blocked pixel ends the search, so later obstacles are never reported.
            If (Not IsPointTraversable(p.X, p.Y)) Then
                result.Position = Vector.FromPoint(p)
                result.DoCollide = True
                Exit Do
            End If

            ' Walking backwards if the line runs from the destination to the position
            If Not points(0) = CType(position, Point) Then
                i -= 1
                If i < 0 Then Exit Do
                Continue Do
            End If

            i += 1
            If i >= points.Count Then Exit Do

        Loop

        ' Job is finished
        Return result

    End Function

    Private Sub Swap(Of T)(ByRef a As T, ByRef b As T)
        Dim temp As T = a
        a = b
        b = temp
    End Sub

    Private Function BresenhamLine(p0 As Point, p1 As Point) As List(Of Point)
        Return BresenhamLine(p0.X, p0.Y, p1.X, p1.Y)
    End Function

    ''' <summary>
    ''' Returns every pixel from one endpoint to the other, both included, as deltaX + 1 points
    ''' along the driving axis.
    ''' </summary>
    Private Function BresenhamLine(x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer) As List(Of Point)

        Dim coordinates As New List(Of Point)

        ' For steep lines the axes are swapped so that x is always the axis stepped by one. Points
        ' are swapped back when added.
        Dim steep As Boolean = (Math.Abs(y1 - y0) > Math.Abs(x1 - x0))

        If steep Then
            Me.Swap(x0, y0)
            Me.Swap(x1, y1)
        End If

        ' Forces left-to-right order, which is why RayCast must check which end the list starts
        ' at.
        If x0 > x1 Then
            Me.Swap(x0, x1)
            Me.Swap(y0, y1)
        End If

        Dim deltaX As Integer = x1 - x0
        Dim deltaY As Integer = Math.Abs(y1 - y0)

        Dim err As Integer = 0

        Dim yStep As Integer
        Dim Y As Integer = y0

        If y0 < y1 Then
            yStep = 1
        Else
            yStep = -1
        End If

        For i = x0 To x1

            If steep Then
                coordinates.Add(New Point(Y, i))
            Else
                coordinates.Add(New Point(i, Y))
            End If

            ' Example from (0,0) to (4,2): deltaX 4 and deltaY 2 yield (0,0), (1,1), (2,1), (3,2),
            ' (4,2), because y advances whenever twice the accumulated error reaches deltaX.
            err = err + deltaY

            If (2 * err >= deltaX) Then
                Y = Y + yStep
                err = err - deltaX
            End If

        Next

        Return coordinates

    End Function

    ''' <summary>
    ''' Empty space, anything outside the grid and empty slots count as traversable. Only a pixel
    ''' marked solid in its tile's SolidityMap blocks.
    ''' </summary>
    Private Function IsPointTraversable(x As Integer, y As Integer) As Boolean

        ' The map is drawn at the scene's offset, so the window pixel is moved back onto the map.
        x -= Me.X
        y -= Me.Y

        ' Floor keeps pixels just left of or above the map from rounding to column or row 0.
        ' Example: with tileSize 16 and offset X 8, window x 45 becomes 37, which is column 2 and
        ' pixel 5 within the tile.
        Dim i = CInt(Math.Floor(x / CSng(tileSize)))
        Dim j = CInt(Math.Floor(y / CSng(tileSize)))

        If i < 0 Then Return True
        If i >= horizontalTileCount Then Return True

        If j < 0 Then Return True
        If j >= verticalTileCount Then Return True

        Dim tile = GetTile(i, j)
        If tile Is Nothing Then Return True

        ' x and y are non-negative here, because negative values returned earlier, so Mod gives
        ' the pixel inside the tile.
        Dim p = x Mod tileSize
        Dim q = y Mod tileSize

        Return Not tile.SolidityMap(p, q)

    End Function

    ''' <summary>
    ''' Destinations depend only on grid position and tileSize, and each bitmap is scaled to a
    ''' tileSize square.
    ''' </summary>
    Public Sub DrawTiles(g As Graphics)
        For i = 0 To horizontalTileCount - 1
            For j = 0 To verticalTileCount - 1
                Dim tile = tiles(j * horizontalTileCount + i)
                If tile Is Nothing Then Continue For
                Dim srcRect As New Rectangle(0, 0, tile.Bitmap.Width, tile.Bitmap.Height)
                ' A flip uses a source rectangle that starts at the far edge with negative size.
                ' For a 16-pixel bitmap, X becomes 16 and Width becomes -16, which mirrors the
                ' image.
                If tile.HorizontalFlip Then
                    srcRect.X += srcRect.Width
                    srcRect.Width = -srcRect.Width
                End If
                If tile.VerticalFlip Then
                    srcRect.Y += srcRect.Height
                    srcRect.Height = -srcRect.Height
                End If
                Dim destRect = New Rectangle(i * tileSize, j * tileSize, tileSize, tileSize)
                g.DrawImage(tile.Bitmap, destRect, srcRect, GraphicsUnit.Pixel)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tileset.png is read from the working directory on every call and drawn at the offset at its
    ''' own pixel size after the surface is cleared.
    ''' </summary>
    Public Sub Draw(g As Graphics)
        Using source As New Bitmap("Tileset.png")
            Using destinationBitmap As New Bitmap(source.Width, source.Height, Imaging.PixelFormat.Format32bppPArgb)
                g.Clear(Color.Black)
                g.DrawImage(source, New Rectangle(X, Y, destinationBitmap.Width, destinationBitmap.Height))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Single values are rounded to whole pixels when stored in the Integer offset.
    ''' </summary>
    Sub Update(dx As Single, dy As Single)
        X = dx
        Y = dy
    End Sub

    ''' <summary>
    ''' Row by row, empty slots included as Nothing.
    ''' </summary>
    Iterator Function GetAllTiles() As IEnumerable(Of Tile)

        For pY = 0 To Me.Size.Height - 1
            For pX = 0 To Me.Size.Width - 1
                Yield GetTile(pX, pY)
            Next
        Next

    End Function

    ''' <summary>
    ''' Yields the outline of a square clamped to the grid, top and bottom rows first and then left
    ''' and right columns. Corners come out twice, and with distance 0 the origin tile comes out
    ''' four times. Empty slots yield Nothing.
    ''' </summary>
    Iterator Function GetBorderTilesInArea(xOrigin As Integer, yOrigin As Integer, distance As Integer) As IEnumerable(Of Tile)

        Dim xMinus As Integer = Math.Max(0, xOrigin - distance)
        Dim xPlus As Integer = Math.Min(Me.Size.Width - 1, xOrigin + distance)
        Dim yMinus As Integer = Math.Max(0, yOrigin - distance)
        Dim yPlus As Integer = Math.Min(Me.Size.Height - 1, yOrigin + distance)

        For pX = xMinus To xPlus

            Dim tile = GetTile(pX, yMinus)
            Yield tile

            tile = GetTile(pX, yPlus)
            Yield tile

        Next

        For pY = yMinus To yPlus

            Dim tile = GetTile(xMinus, pY)
            Yield tile

            tile = GetTile(xPlus, pY)
            Yield tile

        Next

    End Function

    ''' <summary>
    ''' Covers all directions, with both endpoints included. From (0,0) to (3,1) it yields (0,0),
    ''' (1,0), (2,1) and (3,1). Coordinates are not clamped to the grid.
    ''' </summary>
    Iterator Function GetTilesAlongLine(xOrigin As Integer, yOrigin As Integer, xDestination As Integer, yDestination As Integer) As IEnumerable(Of Tile)

        ' Bresenham algorithm revision

        Dim dx = Math.Abs(xDestination - xOrigin)
        Dim dy = Math.Abs(yDestination - yOrigin)
        Dim xStep = If(xOrigin < xDestination, 1, -1)
        Dim yStep = If(yOrigin < yDestination, 1, -1)
        Dim err = dx - dy
        Do
            Yield GetTile(xOrigin, yOrigin)
            ' Stopping only on an exact match is what ends the loop. The error steps always move
            ' the point toward the destination.
            If (xOrigin = xDestination AndAlso yOrigin = yDestination) Then Return
            Dim e2 = 2 * err
            If (e2 > -dy) Then
                err = err - dy
                xOrigin = xOrigin + xStep
            End If

            If (e2 < dx) Then
                err = err + dx
                yOrigin = yOrigin + yStep
            End If
        Loop

    End Function

    ''' <summary>
    ''' Clamped square, row by row, empty slots included as Nothing.
    ''' </summary>
    Iterator Function GetTilesInArea(xOrigin As Integer, yOrigin As Integer, distance As Integer) As IEnumerable(Of Tile)

        Dim xMinus As Integer = Math.Max(0, xOrigin - distance)
        Dim xPlus As Integer = Math.Min(Me.Size.Width - 1, xOrigin + distance)
        Dim yMinus As Integer = Math.Max(0, yOrigin - distance)
        Dim yPlus As Integer = Math.Min(Me.Size.Height - 1, yOrigin + distance)

        For pY = yMinus To yPlus
            For pX = xMinus To xPlus
                Yield GetTile(pX, pY)
            Next
        Next

    End Function

    ''' <summary>
    ''' Yields the outline of a diamond, meaning tiles at Manhattan distance radius, with each point
    ''' clamped to the grid. The hash set drops repeats. Radius 2 at (5,5) yields 8 tiles: (5,3),
    ''' (5,7), (4,6), (4,4), (6,6), (6,4), (3,5) and (7,5). Every outline slot must hold a tile, or
    ''' IndexFor throws.
    ''' </summary>
    Iterator Function GetBorderTilesInRadius(xOrigin As Integer, yOrigin As Integer, radius As Integer) As IEnumerable(Of Tile)

        Dim [set] As New HashSet(Of Integer)

        Dim xMinus As Integer = Math.Max(0, xOrigin - radius)
        Dim xPlus As Integer = Math.Min(Me.Size.Width - 1, xOrigin + radius)
        Dim yMinus As Integer = Math.Max(0, yOrigin - radius)
        Dim yPlus As Integer = Math.Min(Me.Size.Height - 1, yOrigin + radius)

        Dim temporaryTile As Tile = Nothing

        ' Top and bottom tips. With radius 0 both are the origin, so it is yielded once.
        If Me.AddToHashSet([set], xOrigin, yMinus, temporaryTile) Then Yield temporaryTile
        If Me.AddToHashSet([set], xOrigin, yPlus, temporaryTile) Then Yield temporaryTile

        For i = 1 To radius

            ' Each step moves i columns out and radius - i rows from the centre row, covering all
            ' four edges of the diamond. Clamping folds points beyond the grid onto its edge,
            ' where the set catches duplicates.
            If Me.AddToHashSet([set], Math.Max(xMinus, xOrigin - i), Math.Min(yPlus, yOrigin + radius - i), temporaryTile) Then Yield temporaryTile
            If Me.AddToHashSet([set], Math.Max(xMinus, xOrigin - i), Math.Max(yMinus, yOrigin - radius + i), temporaryTile) Then Yield temporaryTile

            If Me.AddToHashSet([set], Math.Min(xPlus, xOrigin + i), Math.Min(yPlus, yOrigin + radius - i), temporaryTile) Then Yield temporaryTile
            If Me.AddToHashSet([set], Math.Min(xPlus, xOrigin + i), Math.Max(yMinus, yOrigin - radius + i), temporaryTile) Then Yield temporaryTile

        Next

    End Function

End Class
