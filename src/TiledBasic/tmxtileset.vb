#Region "Imports"

Imports System.IO
Imports System.Xml.Linq
#End Region

Namespace Global.TiledBasic
    Public Class TmxTileset
        ''' <summary>
        ''' The tileset's image; Nothing for a tileset without one.
        ''' </summary>
        Public Property Image As TmxImage

        ''' <summary>
        ''' The global id of the tileset's first tile, as the map names it.
        ''' </summary>
        Public Property FirstGid As Integer

        Public Sub New(xTileset As XElement, tmxDir As String)
            FirstGid = If(CType(xTileset.Attribute("firstgid"), Integer?), 1)
            ' A tileset kept in its own TSX file is read from there, relative to the map.
            Dim source As String = xTileset.Attribute("source")
            If source IsNot Nothing Then
                source = Path.Combine(tmxDir, source)
                xTileset = XDocument.Load(source).Element("tileset")
                tmxDir = Path.GetDirectoryName(source)
            End If

            Dim xImage = xTileset.Element("image")
            If xImage IsNot Nothing Then Image = New TmxImage(xImage, tmxDir)
        End Sub
    End Class

    Public Class TmxImage
        ''' <summary>
        ''' The image file's path, joined to the folder of the file that names it.
        ''' </summary>
        Public Property Source As String

        Public Sub New(xImage As XElement, tmxDir As String)
            Source = Path.Combine(tmxDir, xImage.Attribute("source"))
        End Sub
    End Class
End Namespace
