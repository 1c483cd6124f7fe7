#Region "Imports"

Imports System.IO
Imports System.Xml.Linq
#End Region

Namespace Global.TiledBasic
    ''' <summary>
    ''' Anything in a map that carries a name: layers, image layers and object groups.
    ''' </summary>
    Public Interface ITmxElement
        Property Name As String
    End Interface

    ''' <summary>
    ''' The name and value of each property in a properties element; empty where there is none.
    ''' </summary>
    Public Class PropertyDict
        Inherits Dictionary(Of String, String)

        Public Sub New(xmlProp As XElement)
            If xmlProp Is Nothing Then Return
            For Each p In xmlProp.Elements("property")
                ' Tiled writes a multi-line value as the element's text instead of an attribute.
                Add(p.Attribute("name"), If(CType(p.Attribute("value"), String), p.Value))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A map read from a TMX file: its size, tilesets, tile layers, object groups and image layers.
    ''' </summary>
    Public Class TmxMap
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property TileWidth As Integer
        Public Property Tilesets As List(Of TmxTileset)
        Public Property Layers As List(Of TmxLayer)
        Public Property ObjectGroups As List(Of TmxObjectGroup)
        Public Property ImageLayers As List(Of TmxImageLayer)

        Public Sub New(filename As String)
            Dim xMap = XDocument.Load(filename).Element("map")
            ' Image sources are relative to the map's folder.
            Dim tmxDir = Path.GetDirectoryName(filename)

            Width = xMap.Attribute("width")
            Height = xMap.Attribute("height")
            TileWidth = xMap.Attribute("tilewidth")

            Tilesets = xMap.Elements("tileset").Select(Function(e) New TmxTileset(e, tmxDir)).ToList()
            Layers = xMap.Elements("layer").Select(Function(e) New TmxLayer(e, Width, Height)).ToList()
            ObjectGroups = xMap.Elements("objectgroup").Select(Function(e) New TmxObjectGroup(e)).ToList()
            ImageLayers = xMap.Elements("imagelayer").Select(Function(e) New TmxImageLayer(e, tmxDir)).ToList()
        End Sub
    End Class
End Namespace
