' Runs the game in a screen-sized form. Loading builds a tile scene from a map file, registers a
' miner and a wife, and starts a multimedia timer and an FPS timer. Each timer tick adds one owed
' game step and moves the camera. Each paint draws the scene and settles one owed step by updating
' entities and delayed messages. It then draws the sprites and a ray cast from a draggable blue
' dot toward the cursor, and invalidates the form so it paints again. _SpeedCounter is shared
' between the timer thread and the paint loop.
Imports System.Drawing.Drawing2D
Imports System.Timers
Imports TiledBasic.TmxLayerTile
Imports TiledBasic

Imports WestWorld.Game
Imports WestWorld.Game.Entities


Public Class MainForm

    Public Sub New()
        InitializeComponent()
        ' Double buffering, together with the empty OnPaintBackground, keeps the constant repaint
        ' loop from flickering.
        DoubleBuffered = True
        KeyPreview = True
        ' Seeds the timestamp so the first tick measures time since construction, not since the
        ' start of the tick epoch.
        LastTime = DateTime.Now.Ticks

        AddHandler Paint, AddressOf OnPaintMainForm
        AddHandler MouseDown, AddressOf OnMouseDownMainForm
        AddHandler MouseUp, AddressOf OnMouseUpMainForm

        _StartPosition = New Vector(150, 150)
    End Sub

    Private _Buffer As Bitmap = Nothing

    Private _GameSpeed As Integer
    Private _RenderScene As Boolean
    Private _Fps As Single
    Private _IsPlaying As Boolean
    Private _Keys As GameKeys
    Private _Entities As List(Of Sprite)

    ''' <summary>
    ''' Paints counted since the FPS timer last fired.
    ''' </summary>
    Private _FpsCounter As Single
    ''' <summary>
    ''' Game steps owed: incremented on the timer thread and decremented in paint; a paint skips the
    ''' update while it is zero or less.
    ''' </summary>
    Private _SpeedCounter As Integer
    ''' <summary>
    ''' Diameter of the drawn dots; the -5 offsets centre a 10-pixel dot on its point.
    ''' </summary>
    Private Const cursorImageSize As Integer = 10
    Private _StartPosition As Vector
    Private _EndPosition As Vector
    Private _Scene As Scene

    Private WithEvents MainTimer As MultimediaTimer

    Private rightMouseButtonPressed As Boolean = False
    Private LastTime As Long
    ''' <summary>
    ''' Window class style bit that disables the close button, leaving Escape as the keyboard way
    ''' out.
    ''' </summary>
    Private Const CP_NOCLOSE_BUTTON As Integer = &H200

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        _GameSpeed = 50
        _RenderScene = False
        _SpeedCounter = 0
        _FpsCounter = 0
        _Fps = 0
        _Keys = GameKeys.Null
        _IsPlaying = True
        ClientSize = New Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)

        _Buffer = New Bitmap(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        ' Loaded before the timers start and before the camera handler is attached, so camera
        ' events find a scene.
        LoadScene("WestWorld.tmx")
        ' Interval in milliseconds from the speed: 1000 \ 50 = 20 ms, or 50 ticks per second.
        MainTimer = New MultimediaTimer(1000 \ _GameSpeed)
        ' The 2000 ms period must match the divide-by-two in FpsTimerElapsed.
        FpsTimer.Interval = 2000

        Initialize()

        AddHandler FpsTimer.Elapsed, AddressOf FpsTimerElapsed
        AddHandler MainTimer.Tick, AddressOf MainTimerTick
        AddHandler KeyUp, AddressOf MainFormKeyUp
        AddHandler KeyDown, AddressOf MainFormKeyDown
        AddHandler Utility.TriggerCameraUpdate, AddressOf OnUpdateScene

        MainTimer.Start()
        FpsTimer.Start()
    End Sub

    ''' <summary>
    ''' Closing the form, Escape's Application.Exit included, stops the timer, so no tick reaches it.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MainTimer.Stop()
    End Sub

    Private Sub Initialize()
        ' F5 also calls this, so it replaces the list and re-initializes the manager before
        ' registering a fresh miner and wife.
        _Entities = New List(Of Sprite)

        Dim Miner = New Entities.Miner(EntityType.em_Miner)
        Dim Wife = New Entities.Wife(EntityType.em_Wife)

        EntityManager.Instance.Initialize()
        EntityManager.Instance.RegisterEntity(Miner)
        EntityManager.Instance.RegisterEntity(Wife)

        _Entities.Add(Miner)
        _Entities.Add(Wife)
    End Sub

    Private Sub UpdateGame()
        If _IsPlaying AndAlso _SpeedCounter > 0 Then
            _Entities.ForEach(Sub(e As Sprite) e.Update())
            ' Runs only after every entity has updated in this step.
            MessageDispatcher.Instance.DispatchDelayedMessages()

            ' Interlocked, because the timer thread increments the same field at the same time.
            Threading.Interlocked.Decrement(_SpeedCounter)
            If _SpeedCounter = 0 Then _RenderScene = True
        End If
    End Sub

    Private Sub FpsTimerElapsed(sender As Object, e As ElapsedEventArgs)
        ' Paints over two seconds halved gives paints per second, e.g. 120 counted becomes 60.
        _Fps = _FpsCounter / 2.0F
        _FpsCounter = 0
    End Sub

    Private Sub MainTimerTick(e As EventArgs)
        Threading.Interlocked.Increment(_SpeedCounter)
        Game.Timer.Instance.CurrentTime += 1

        ' DateTime ticks are 100 ns, so dividing by 10000 gives elapsed milliseconds, about 20 at
        ' the 20 ms interval.
        Dim diff As Long = (DateTime.Now.Ticks - LastTime) \ 10000
        LastTime = DateTime.Now.Ticks

        ' Runs on the multimedia timer's thread, not the UI thread.
        Utility.UpdateCamera(Control.MousePosition, Width, Height, diff)
    End Sub

    Private Sub MainFormKeyDown(sender As Object, e As KeyEventArgs)
        ' KeyData includes modifiers, so Shift+Up and similar combinations match no case.
        Select Case e.KeyData
            Case Keys.Up
                _Keys = GameKeys.Up
            Case Keys.Down
                _Keys = GameKeys.Down
            Case Keys.Left
                _Keys = GameKeys.Left
            Case Keys.Right
                _Keys = GameKeys.Right
            Case Keys.Escape
                _IsPlaying = False
                ' A negative value keeps the paint guard closed even if the timer adds one more
                ' step before it stops.
                _SpeedCounter = -1
                Application.Exit()
            Case Keys.F5
                Initialize()
        End Select
    End Sub

    Private Sub MainFormKeyUp(sender As Object, e As KeyEventArgs)
        ' Releasing any arrow clears the direction, even while another arrow is still held.
        Select Case e.KeyData
            Case Keys.Up
                _Keys = GameKeys.Null
            Case Keys.Down
                _Keys = GameKeys.Null
            Case Keys.Left
                _Keys = GameKeys.Null
            Case Keys.Right
                _Keys = GameKeys.Null
        End Select
    End Sub

    Private Sub OnPaintMainForm(sender As Object, e As PaintEventArgs)
        ' An exception ends the frame early, without drawing the rest or reaching Invalidate.
        Try
            _Scene.Draw(e.Graphics)

            ' While the right button is held, the cursor moves the blue start dot; otherwise it
            ' moves the red end point.
            If rightMouseButtonPressed Then
                _StartPosition = Vector.FromPoint(PointToClient(Cursor.Position))
            Else
                _EndPosition = Vector.FromPoint(PointToClient(Cursor.Position))
            End If

            ' The game is stepped from paint, not from the timer, and only as many times as ticks
            ' are owed.
            UpdateGame()
            _FpsCounter += 1

            e.Graphics.FillEllipse(Brushes.Blue, New Rectangle(CInt(_StartPosition.X) - 5, CInt(_StartPosition.Y) - 5, cursorImageSize, cursorImageSize))

            Dim direction As Vector = _EndPosition - _StartPosition
            Dim distance = direction.Magnitude
            direction.Normalize()

            ' Cast one ray from start to end position
            Dim result As Scene.RayCastingResult = _Scene.RayCast(_StartPosition, direction, distance)

            ' The ray stops at its first collision, so the red line ends at the hit point, or at
            ' the cursor if nothing is hit.
            Dim imp As New Point
            If result.DoCollide Then
                imp = result.Position
            Else
                imp = _EndPosition
            End If


            ' Sprites are drawn after the scene and before the ray line, so the line and dot
            ' appear on top of them.
            _Entities.ForEach(Sub(sprite) e.Graphics.DrawImage(sprite.Image, sprite.CurrentPosition, sprite.CurrentX, sprite.CurrentY, sprite.Width, sprite.Height, GraphicsUnit.Pixel))

            ' Draw path and end dot
            e.Graphics.DrawLine(Pens.Red, _StartPosition, imp)
            e.Graphics.FillEllipse(Brushes.Red, New Rectangle(imp.X - 5, imp.Y - 5, cursorImageSize, cursorImageSize))

            ' Draw Text
            e.Graphics.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, 20))
            e.Graphics.DrawString("Click and hold the right mouse button to drag the blue dot", Font, Brushes.Black, New PointF(0, 3))
            ' Invalidating at the end of each paint queues the next one, which makes painting the
            ' game loop.
            Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Left empty so the background is never erased; the scene covers the whole client area each
    ''' frame.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Handler for the utility's camera event; forwards the scroll offsets to the scene.
    ''' </summary>
    Private Sub OnUpdateScene(dx As Single, dy As Single)
        _Scene.Update(dx, dy)
    End Sub

    Private Sub OnMouseUpMainForm(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            rightMouseButtonPressed = False
            ' Releasing warps the cursor back to the end point, so the red point stays where it
            ' was.
            Cursor.Position = PointToScreen(New Point(CInt(_EndPosition.X), CInt(_EndPosition.Y)))
        End If
    End Sub

    Private Sub OnMouseDownMainForm(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            rightMouseButtonPressed = True
            ' Warps the cursor onto the blue dot, so dragging starts from its current position.
            Cursor.Position = PointToScreen(New Point(CInt(_StartPosition.X), CInt(_StartPosition.Y)))
        End If
    End Sub

    Public Sub LoadScene(filePath As String)
        Try
            Dim map As TmxMap
            map = MapManager.Instance.Databind(filePath)

            ' A map that fails to bind leaves any existing scene untouched.
            If map Is Nothing Then Return

            _Scene = Nothing

            Dim tiles As Bitmap = Nothing
            Dim numTilesHorizontal As Integer = 0
            Dim numTilesVertical As Integer = 0
            Dim tileSize As Integer = map.TileWidth

            ' Load the tileset image file
            Dim tileSetImage As TmxImage = map.Tilesets(0).Image
            ' Only the file name is kept, so the tileset image is loaded relative to the working
            ' directory.
            Dim tileSetPath As String = IO.Path.GetFileName(tileSetImage.Source)
            tiles = New Bitmap(tileSetPath)

            ' Tiles per sheet row and column, e.g. a 256-pixel-wide sheet with 32-pixel tiles
            ' gives 8 per row.
            numTilesHorizontal = tiles.Width \ tileSize
            numTilesVertical = tiles.Height \ tileSize

            ' Create scene with default viewport as widthInTiles and heightInTiles
            _Scene = New Scene(map.Width, map.Height, tileSize)

            Dim x As Integer = 0
            Dim y As Integer = 0

            ' Layers are walked from last to first, and only those named TileLayer are read.
            For layer As Integer = map.Layers.Count - 1 To 0 Step -1

                Dim l = map.Layers(layer)

                If l.Name = "TileLayer" Then
                    For Each layerTile In l.Tiles
                        ' The tileset's tiles count from its first global id.
                        Dim tileGid As Integer = layerTile.Gid - map.Tilesets(0).FirstGid
                        Dim tileX As Integer = layerTile.X ' e.g. tile position is (4,9)
                        Dim tileY As Integer = layerTile.Y ' so 4 is X and 9 is Y in tmx file
                        Dim horizontalFlip As Boolean = layerTile.HorizontalFlip 'flag which indicates that tile is flipped horizontally
                        Dim verticalFlip As Boolean = layerTile.VerticalFlip 'flag which indicates that tile is flipped vertically

                        'Calculates row and col of tile in tileset row 
                        Dim row As Integer = CInt(Math.Floor(tileGid / numTilesHorizontal))
                        Dim col As Integer = tileGid Mod numTilesHorizontal

                        ' Example: local id 19 with 8 tiles per row gives row 2 and column 3, so
                        ' the source rectangle is (96, 64, 32, 32).
                        Dim tileRectangle As Rectangle = New Rectangle(tileSize * col, tileSize * row, tileSize, tileSize)
                        ' Each tile gets its own copy of its image, so the tileset can be disposed
                        ' afterwards.
                        Dim tileBitmap As Bitmap = New Bitmap(tileSize, tileSize)
                        Dim g As Graphics = Graphics.FromImage(tileBitmap)
                        g.DrawImage(tiles, New Rectangle(0, 0, tileSize, tileSize), tileRectangle, GraphicsUnit.Pixel)
                        g.Dispose()


                        ' set x position of current tile
                        x = tileX * tileSize
                        ' set y position of current tile
                        y = tileY * tileSize
                        ' create new tile
                        Dim newTile As New Tile(tileX, tileY, New Point(x, y))
                        newTile.Bitmap = tileBitmap
                        newTile.HorizontalFlip = horizontalFlip
                        newTile.VerticalFlip = verticalFlip
                        newTile.BuildSolidityMap()
                        _Scene.SetTile(tileX, tileY, newTile)
                    Next
                End If
            Next

            ' Safe to release here because every tile was copied into its own bitmap above.
            tiles.Dispose()

            ' Draws the new scene straight away instead of waiting for the next paint.
            Using g As Graphics = CreateGraphics()
                _Scene.Draw(g)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON

            Return myCp
        End Get
    End Property
End Class
