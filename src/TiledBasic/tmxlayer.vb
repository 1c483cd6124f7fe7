' Builds a tile layer from a TMX layer element. It reads the name, opacity and visibility, using
' defaults when they are absent, then decodes the data child into a flat list of tiles, each
' tagged with its column and row. Data may be base64, comma-separated text, or child tile
' elements; any other encoding throws. The caller supplies width and height, because they are not
' read from the element.
Imports WestWorld
#Region "Imports"

Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Linq
Imports System.Linq
#End Region


Namespace Global.TiledBasic
    Public Class TmxLayer
        Implements ITmxElement

#Region "Properties"

        ''' <summary>
        ''' The name of the layer (string)
        ''' </summary>
        Public Property Name As String Implements ITmxElement.Name

        ''' <summary>
        ''' The opacity of the layer as a value from 0 to 1. Defaults to 1.
        ''' </summary>
        Public Property Opacity As Double

        ''' <summary>
        ''' Whether the layer is shown (1) or hidden (0). Defaults to 1.
        ''' </summary>
        Public Property Visible As Boolean

        ''' <summary>
        ''' Filled row by row with x varying fastest, so a tile's list index is y * width + x.
        ''' </summary>
        Public Property Tiles As List(Of TmxLayerTile)

        ''' <summary>
        ''' A list of properties.
        ''' </summary>
        Public Property Properties As PropertyDict

#End Region

        Public Sub New(xLayer As XElement, width As Integer, height As Integer)
            Name = xLayer.Attribute("name")
            Opacity = If(CType(xLayer.Attribute("opacity"), Double?), 1.0) 'Optional
            Visible = If(CType(xLayer.Attribute("visible"), Boolean?), True)   'Optional

            Dim dataElement = xLayer.Element("data")
            Dim encoding As String = dataElement.Attribute("encoding") 'Optional

            'Create the tiles
            Tiles = New List(Of TmxLayerTile)()
            If encoding = "base64" Then
                Dim b64Data = New TmxBase64Data(dataElement)
                Dim dataStream = b64Data.Data
                ' Reads exactly width * height unsigned 32-bit values from the stream. A shorter
                ' stream makes ReadUInt32 throw.
                Using reader = New BinaryReader(dataStream)
                    'Create all tiles by sequentionally reading the uints
                    For y As Integer = 0 To height - 1
                        For x As Integer = 0 To width - 1
                            Tiles.Add(New TmxLayerTile(reader.ReadUInt32(), x, y))
                        Next
                    Next
                End Using
            ElseIf encoding = "csv" Then
                Dim csv As String = dataElement.Value
                Dim arrayIndex As Integer = 0
                ' Trim below removes the line breaks that sit between values. An empty entry, as
                ' from a trailing comma, makes Parse throw.
                Dim arr = csv.Split(","c)
                For Each entry In arr
                    Dim gid As UInt32 = UInt32.Parse(entry.Trim())
                    ' For example, with width 10, entry 23 lands at x = 3, y = 2. Width must be
                    ' nonzero, or the integer Mod and \ throw.
                    Dim x As Integer = arrayIndex Mod width
                    Dim y As Integer = arrayIndex \ width
                    Tiles.Add(New TmxLayerTile(gid, x, y))
                    arrayIndex += 1
                Next
            ElseIf encoding Is Nothing Then
                Dim arrayIndex As Integer = 0
                For Each tile As XElement In dataElement.Elements("tile")
                    Dim gid As UInt32 = tile.Attribute("gid")
                    ' Same row-major mapping as the csv branch, counting only tile children.
                    Dim x As Integer = arrayIndex Mod width
                    Dim y As Integer = arrayIndex \ width
                    Tiles.Add(New TmxLayerTile(gid, x, y))
                    arrayIndex += 1
                Next
            Else
                Throw New Exception("TmxLayer: Unknown encoding.")
            End If

            Properties = New PropertyDict(xLayer.Element("properties"))
        End Sub
    End Class
End Namespace
