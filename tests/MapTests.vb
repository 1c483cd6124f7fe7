''' <summary>
''' Map reading (TiledBasic) and MapManager's path matrix and A* paths.
''' </summary>
<SetUpFixture>
Public Class WorkingDirectory
    ''' <summary>
    ''' The program loads its map and images by bare name from the working directory.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub UseTheBuildFolder()
        Environment.CurrentDirectory = TestContext.CurrentContext.TestDirectory
    End Sub
End Class

Public Class MapTests
    ''' <summary>
    ''' Writes a map with the given layers and objects beside the tests and reads it back.
    ''' </summary>
    Private Shared Function LoadMap(width As Integer, height As Integer, body As String) As TmxMap
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "westworld-test.tmx")
        IO.File.WriteAllText(path, $"<map width=""{width}"" height=""{height}"" tilewidth=""32"" tileheight=""32""><tileset firstgid=""1""><image source=""t.png""/></tileset>{body}</map>")
        Return New TmxMap(path)
    End Function

    Private Shared Function Layer(name As String, width As Integer, height As Integer, data As String) As String
        Return $"<layer name=""{name}"" width=""{width}"" height=""{height}"">{data}</layer>"
    End Function

    ' The gids 1 to 6, with the horizontal, vertical, diagonal, and both horizontal and vertical flip
    ' bits set on 3, 4, 5 and 6.
    <TestCase("<data><tile gid=""1""/><tile gid=""2""/><tile gid=""2147483651""/><tile gid=""1073741828""/><tile gid=""536870917""/><tile gid=""3221225478""/></data>")>
    <TestCase("<data encoding=""csv"">1,2,2147483651,
1073741828,536870917,3221225478</data>")>
    <TestCase("<data encoding=""base64"">AQAAAAIAAAADAACABAAAQAUAACAGAADA</data>")>
    <TestCase("<data encoding=""base64"" compression=""gzip"">
   H4sIAAAAAAACA2NkYGBgAmJmBoYGFgYGB1YGBgU2BoYDABrMMosYAAAA
</data>")>
    <TestCase("<data encoding=""base64"" compression=""zlib"">eJxjZGBgYAJiZgaGBhYGBgdWBgYFNgaGAwALGAG2</data>")>
    Public Sub EachEncodingGivesTheSameTilesWithTheirFlipsCleared(data As String)
        Dim camera As New PointF(Configuration.X, Configuration.Y)
        Dim map = LoadMap(3, 2, Layer("L", 3, 2, data))

        Assert.That(New PointF(Configuration.X, Configuration.Y), [Is].EqualTo(camera), "the camera")

        Assert.That(map.Width, [Is].EqualTo(3))
        Assert.That(map.TileWidth, [Is].EqualTo(32))
        Assert.That(map.Tilesets(0).Image.Source, [Is].EqualTo(IO.Path.Combine(IO.Path.GetTempPath(), "t.png")))
        Dim tiles = map.Layers.Single().Tiles
        Assert.That(tiles.Select(Function(t) t.Gid), [Is].EqualTo({1, 2, 3, 4, 5, 6}))
        Assert.That(tiles.Select(Function(t) t.HorizontalFlip), [Is].EqualTo({False, False, True, False, False, True}))
        Assert.That(tiles.Select(Function(t) t.VerticalFlip), [Is].EqualTo({False, False, False, True, False, True}))
        Assert.That(tiles.Select(Function(t) New Point(t.X, t.Y)), [Is].EqualTo({New Point(0, 0), New Point(1, 0), New Point(2, 0), New Point(0, 1), New Point(1, 1), New Point(2, 1)}))
    End Sub

    <Test>
    Public Sub ObjectGroupsAndImageLayersAreRead()
        Dim map = LoadMap(1, 1, "<objectgroup name=""Doors""><object name=""Shack"" x=""48"" y=""16.5""/><object name=""Bank"" x=""0"" y=""80""/></objectgroup>" &
                                "<imagelayer name=""Sky""><image source=""sky.png""/></imagelayer>")

        Dim doors = map.ObjectGroups.Single()
        Assert.That(doors.Name, [Is].EqualTo("Doors"))
        Assert.That(doors.Objects.Select(Function(o) $"{o.Name} {o.X} {o.Y}"), [Is].EqualTo({"Shack 48 16.5", "Bank 0 80"}))
        Assert.That(map.ImageLayers.Single().Image.Source, [Is].EqualTo(IO.Path.Combine(IO.Path.GetTempPath(), "sky.png")))
    End Sub

    <TestCase("<data encoding=""base32"">AEAQ====</data>", "TmxLayer: Unknown encoding.")>
    <TestCase("<data encoding=""base64"" compression=""zstd"">AQAAAA==</data>", "TmxBase64Data: Unknown compression.")>
    Public Sub AnUnknownEncodingIsRefused(data As String, message As String)
        Assert.That(Sub() LoadMap(1, 1, Layer("L", 1, 1, data)), Throws.Exception.With.Message.EqualTo(message))
    End Sub

    ''' <summary>
    ''' A 7 x 3 map: sidewalks along row 1, the shack's door at (0, 2) and the goldmine's at (6, 2),
    ''' with the cells between the doors off the sidewalk. The shack's door object sits on its tile's
    ''' centre, the goldmine's on its tile's top-left corner.
    ''' </summary>
    Private Shared Sub BindTown()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "westworld-town.tmx")
        IO.File.WriteAllText(path, "<map width=""7"" height=""3"" tilewidth=""32"" tileheight=""32"">" &
            Layer("sidewalks", 7, 3, "<data encoding=""csv"">0,0,0,0,0,0,0,1,1,1,1,1,1,1,0,0,0,0,0,0,0</data>") &
            "<objectgroup name=""Doors""><object name=""Shack"" x=""16"" y=""80""/><object name=""Goldmine"" x=""192"" y=""64""/></objectgroup></map>")
        MapManager.Instance.Databind(path)
    End Sub

    <Test>
    Public Sub DatabindMarksSidewalksDoorsAndTheRest()
        BindTown()

        Dim matrix = MapManager.Instance.Matrix
        Assert.That(matrix(3, 1), [Is].EqualTo(0))
        Assert.That(matrix(0, 2), [Is].EqualTo(1))
        Assert.That(matrix(6, 2), [Is].EqualTo(1))
        Assert.That(matrix(3, 2), [Is].EqualTo(2000))
        Assert.That(matrix(3, 0), [Is].EqualTo(2000))
    End Sub

    <Test>
    Public Sub RequestPathWalksTheSidewalkAroundTheBlockToTheDoor()
        BindTown()

        Dim path = MapManager.Instance.RequestPath(LocationType.Shack, LocationType.Goldmine).ToList()

        Dim expected = {New Point(0, 2), New Point(0, 1), New Point(1, 1), New Point(2, 1), New Point(3, 1), New Point(4, 1), New Point(5, 1), New Point(6, 1), New Point(6, 2)}
        Assert.That(path, [Is].EqualTo(expected.Select(Function(p) New Point(p.X * 32 + 16, p.Y * 32 + 16))))
        Assert.That(path.Last(), [Is].EqualTo(MapManager.Instance.RequestDestination(LocationType.Goldmine)))
    End Sub

    <Test, Timeout(10000)>
    Public Sub RequestRandomDrawsAnyDoorButTheStart()
        BindTown()

        Assert.That(MapManager.Instance.RequestRandom(LocationType.Shack), [Is].EqualTo(MapManager.Instance.RequestDestination(LocationType.Goldmine)))
    End Sub
End Class
