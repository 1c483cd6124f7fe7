Imports System.Reflection
Imports System.Threading

''' <summary>
''' The program as it runs: MainForm on the shipped map under an X display, with its own message
''' loop on a thread of its own, as Program.Main runs it.
''' </summary>
Public Class MainFormTests
    ''' <summary>
    ''' Reaches the form's mouse and key handlers as the window's events do.
    ''' </summary>
    Private Class UserForm : Inherits MainForm
        Sub Press(key As Keys)
            Invoke(Sub() OnKeyDown(New KeyEventArgs(key)))
        End Sub

        Sub RightButton(down As Boolean)
            Dim e As New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)
            Invoke(Sub() If down Then OnMouseDown(e) Else OnMouseUp(e))
        End Sub
    End Class

    Private _Form As UserForm
    Private _Ui As Thread

    Private Function Field(Of T)(name As String) As T
        Return CType(GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_Form), T)
    End Function

    ''' <summary>
    ''' Lets the window play until the condition holds or the seconds run out.
    ''' </summary>
    Private Shared Sub Play(seconds As Integer, Optional until As Func(Of Boolean) = Nothing)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < deadline AndAlso (until Is Nothing OrElse Not until())
            Thread.Sleep(50)
        Loop
    End Sub

    <OneTimeSetUp>
    Public Sub Start()
        _Ui = New Thread(Sub()
                             _Form = New UserForm()
                             Application.Run(_Form)
                         End Sub)
        _Ui.SetApartmentState(ApartmentState.STA)
        _Ui.Start()
        Play(10, Function() _Form IsNot Nothing AndAlso _Form.IsHandleCreated AndAlso Field(Of List(Of Sprite))("_Entities") IsNot Nothing)
    End Sub

    <OneTimeTearDown>
    Public Sub [Stop]()
        If _Ui.IsAlive Then _Form.Invoke(Sub() _Form.Close())
    End Sub

    ''' <summary>
    ''' The shack's block covers the pixels 256 to 447 across and 64 to 223 down of the map, which
    ''' the camera at start, (0, 24), draws from 88 down.
    ''' </summary>
    <TestCase(150, 150, 1, 0, 300, True, 256, 150), Order(1)>
    <TestCase(550, 150, -1, 0, 300, True, 447, 150)>
    <TestCase(150, 150, 0, 1, 300, False, 0, 0)>
    <TestCase(300, 0, 0, 1, 300, True, 300, 88)>
    Public Sub StartLoadsTheSceneAndARayStopsAtTheFirstSolidPixel(x As Integer, y As Integer, dx As Integer, dy As Integer, length As Integer, collides As Boolean, hitX As Integer, hitY As Integer)
        Dim scene = Field(Of Scene)("_Scene")
        ' The timer's camera update, with the mouse away from the edges, puts the scene at the camera.
        Utility.UpdateCamera(New Point(400, 300), 800, 600, 100)

        Dim result = scene.RayCast(New Vector(x, y), New Vector(dx, dy), length)

        Assert.That(result.DoCollide, [Is].EqualTo(collides))
        If collides Then Assert.That(CType(result.Position, Point), [Is].EqualTo(New Point(hitX, hitY)))
    End Sub

    <Test, Order(2)>
    Public Sub TheTimerAndPaintingTakeTheMinerToTheGoldmineWhereHeDigs()
        Dim miner = CType(Field(Of List(Of Sprite))("_Entities")(0), Miner)

        Play(60, Function() miner.GoldCarried > 0)

        Assert.That(miner.Location, [Is].EqualTo(LocationType.Goldmine))
        Assert.That(miner.GoldCarried, [Is].GreaterThan(0))
        Assert.That(New Point(miner.X, miner.Y), [Is].EqualTo(MapManager.Instance.RequestDestination(LocationType.Goldmine)))
    End Sub

    <Test, Order(3)>
    Public Sub RightButtonDragMovesTheBlueDot()
        _Form.RightButton(True)
        Assert.That(Cursor.Position, [Is].EqualTo(_Form.Invoke(Function() _Form.PointToScreen(New Point(150, 150)))))

        _Form.Invoke(Sub() Cursor.Position = _Form.PointToScreen(New Point(400, 500)))
        Play(1)
        _Form.RightButton(False)
        Play(1)

        Assert.That(Field(Of Vector)("_StartPosition"), [Is].EqualTo(New Vector(400, 500)))
    End Sub

    <Test, Order(4)>
    Public Sub F5StartsTheSimulationAnewAndEscapeQuits()
        Dim miner = Field(Of List(Of Sprite))("_Entities")(0)

        _Form.Press(Keys.F5)

        Dim entities = Field(Of List(Of Sprite))("_Entities")
        Assert.That(entities(0), [Is].Not.SameAs(miner))
        Assert.That(EntityManager.Instance.GetEntityFromID(EntityType.em_Miner), [Is].SameAs(entities(0)))
        Assert.That(EntityManager.Instance.GetEntityFromID(EntityType.em_Wife), [Is].SameAs(entities(1)))

        _Form.Press(Keys.Escape)

        Assert.That(_Ui.Join(5000), [Is].True)
    End Sub
End Class

Public Class GameTests
    ''' <summary>
    ''' A miner and his wife on the shipped map, registered as MainForm registers them.
    ''' </summary>
    Private Shared Sub Household(ByRef miner As Miner, ByRef wife As Wife)
        MapManager.Instance.Databind("WestWorld.tmx")
        miner = New Miner(EntityType.em_Miner)
        wife = New Wife(EntityType.em_Wife)
        EntityManager.Instance.Initialize()
        EntityManager.Instance.RegisterEntity(miner)
        EntityManager.Instance.RegisterEntity(wife)
    End Sub

    <Test>
    Public Sub HiHoneyImHomeStartsTheStewAndStewReadyReachesTheMiner()
        Dim miner As Miner = Nothing, wife As Wife = Nothing
        Household(miner, wife)

        ' The first update enters GoHomeAndSleepTilRested; the second, at the shack, greets her.
        miner.Update()
        miner.Update()
        Assert.That(wife.StateMachine.Current, [Is].SameAs(CookStew.Instance))

        ' He is back home resting when the stew that she puts on is ready.
        miner.StateMachine.ChangeState(GoHomeAndSleepTilRested.Instance)
        CookStew.Instance.Execute(wife)
        MessageDispatcher.Instance.DispatchDelayedMessages()
        Assert.That(wife.Cooking, [Is].True)
        WestWorld.Game.Timer.Instance.CurrentTime += 2
        MessageDispatcher.Instance.DispatchDelayedMessages()

        Assert.That(miner.StateMachine.Current, [Is].SameAs(EatStew.Instance))
        Assert.That(wife.Cooking, [Is].False)
    End Sub

    <Test>
    Public Sub TelegramsDueAtOnceAreAllDelivered()
        Dim miner As Miner = Nothing, wife As Wife = Nothing
        Household(miner, wife)

        MessageDispatcher.Instance.DispatchMessage(1, EntityType.em_Wife, EntityType.em_Miner, messageType.Msg_StewReady, 0)
        MessageDispatcher.Instance.DispatchMessage(1, EntityType.em_Miner, EntityType.em_Wife, messageType.Msg_HiHoneyImHome, 0)
        WestWorld.Game.Timer.Instance.CurrentTime += 2
        MessageDispatcher.Instance.DispatchDelayedMessages()

        Assert.That(miner.StateMachine.Current, [Is].SameAs(EatStew.Instance))
        Assert.That(wife.StateMachine.Current, [Is].SameAs(CookStew.Instance))
    End Sub

    <Test>
    Public Sub AMinerSentBackWhileLeavingArrivesWhereHisLocationSays()
        Dim miner As Miner = Nothing, wife As Wife = Nothing
        Household(miner, wife)
        ' Rested at the shack, he sets off for the goldmine and takes a few steps.
        For i = 1 To 60
            miner.Update()
        Next
        Assert.That(miner.Location, [Is].EqualTo(LocationType.Shack))
        Assert.That(New Point(miner.X, miner.Y), [Is].Not.EqualTo(MapManager.Instance.RequestDestination(LocationType.Shack)))

        miner.ChangeDestination(LocationType.Shack)
        For i = 1 To 100
            miner.Update()
        Next

        Assert.That(miner.Location, [Is].EqualTo(LocationType.Shack))
        Assert.That(New Point(miner.X, miner.Y), [Is].EqualTo(MapManager.Instance.RequestDestination(LocationType.Shack)))
    End Sub

    <Test>
    Public Sub TheWifeComesBackFromTheBathroomToWhatSheWasDoing()
        Dim miner As Miner = Nothing, wife As Wife = Nothing
        Household(miner, wife)
        wife.StateMachine.ChangeState(VisitBathroom.Instance)

        ' The random call of nature comes again and again while she is there.
        For i = 1 To 200
            WifesGlobalState.Instance.Execute(wife)
        Next
        VisitBathroom.Instance.Execute(wife)

        Assert.That(wife.StateMachine.Current, [Is].SameAs(DoHouseWork.Instance))
    End Sub

    <TestCase(5, 300, 50, 0)>
    <TestCase(400, 5, 0, 50)>
    <TestCase(795, 595, -50, -50)>
    Public Sub TheMouseAtAnEdgeScrollsTheCamera(mouseX As Integer, mouseY As Integer, dx As Single, dy As Single)
        Dim raised As PointF
        Dim handler As Utility.CameraUpdatingHandler = Sub(x, y) raised = New PointF(x, y)
        Dim before As New PointF(Configuration.X, Configuration.Y)
        AddHandler Utility.TriggerCameraUpdate, handler

        Utility.UpdateCamera(New Point(mouseX, mouseY), 800, 600, 100)

        RemoveHandler Utility.TriggerCameraUpdate, handler
        Assert.That(New PointF(Configuration.X, Configuration.Y), [Is].EqualTo(New PointF(before.X + dx, before.Y + dy)))
        Assert.That(raised, [Is].EqualTo(New PointF(Configuration.X, Configuration.Y)))
    End Sub
End Class

Public Class RulesTests
    ''' <summary>
    ''' A 3 x 2 tile whose only opaque pixel is its top-left one; that pixel makes the tile solid.
    ''' </summary>
    <TestCase(False, False, 0, 0)>
    <TestCase(True, False, 2, 0)>
    <TestCase(False, True, 0, 1)>
    <TestCase(True, True, 2, 1)>
    Public Sub ATileIsSolidWhereItsFlippedPixelIsOpaque(horizontal As Boolean, vertical As Boolean, solidX As Integer, solidY As Integer)
        Dim bitmap As New Bitmap(3, 2)
        bitmap.SetPixel(0, 0, Color.Brown)
        Dim tile As New Tile(0, 0, Point.Empty) With {.Bitmap = bitmap, .HorizontalFlip = horizontal, .VerticalFlip = vertical}

        tile.BuildSolidityMap()

        Assert.That(tile.IsTransparent, [Is].False)
        Assert.That(tile.IsWalkable, [Is].False)
        For x = 0 To 2
            For y = 0 To 1
                Assert.That(tile.SolidityMap(x, y), [Is].EqualTo(x = solidX AndAlso y = solidY), $"pixel {x}, {y}")
            Next
        Next
    End Sub

    <Test>
    Public Sub GetAllTilesGivesEachCellOfTheSceneInTurn()
        Dim scene As New Scene(2, 2, 32)
        Dim tiles As New List(Of Tile)
        For y = 0 To 1
            For x = 0 To 1
                tiles.Add(New Tile(x, y, New Point(x * 32, y * 32)))
                scene.SetTile(x, y, tiles.Last())
            Next
        Next

        Assert.That(scene.GetAllTiles(), [Is].EqualTo(tiles))
    End Sub

    Private Class Walker : Inherits Sprite
        Sub New()
            MyBase.New(0, 0, 32, 32, 1, 3, 0, Nothing)
        End Sub
    End Class

    <Test>
    Public Sub ASpriteFacesItsWayAndStepsThroughItsFrames()
        Dim sprite As New Walker()
        Dim seen As New List(Of Point)
        For Each move In {New Point(10, 0), New Point(0, -10), New Point(-10, 0), New Point(0, 0), New Point(0, 10)}
            sprite.X += move.X
            sprite.Y += move.Y
            sprite.Update()
            seen.Add(New Point(sprite.CurrentX, sprite.CurrentY))
        Next

        ' Rows: 0 down, 32 left, 64 right, 96 up; three frames 32 px apart, then back to the first.
        Assert.That(seen, [Is].EqualTo({New Point(32, 64), New Point(64, 96), New Point(0, 32), New Point(32, 32), New Point(64, 0)}))
    End Sub
End Class
