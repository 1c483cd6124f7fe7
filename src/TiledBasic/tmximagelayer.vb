Imports WestWorld
#Region "Imports"

Imports System.Collections.Generic
Imports System.Xml.Linq
Imports System.Linq
#End Region

Namespace Global.TiledBasic
    Public Class TmxImageLayer
        Implements ITmxElement

#Region "Properties"

        ''' <summary>
        ''' The name of the layer.
        ''' </summary>
        Public Property Name As String Implements ITmxElement.Name

        ''' <summary>
        ''' The width of the layer in tiles. Traditionally confined to the map size, but ≥ 1.11 it can be different. This attribute isn't saved if it's 0.
        ''' </summary>
        Public Property Width As Integer

        ''' <summary>
        ''' The height of the layer in tiles. Traditionally confined to the map size, but ≥ 1.11 it can be different. This attribute isn't saved if it's 0.
        ''' </summary>
        Public Property Height As Integer

        ''' <summary>
        ''' Whether the layer is shown (1) or hidden (0). Defaults to 1.
        ''' </summary>
        Public Property Visible As Boolean

        ''' <summary>
        ''' The opacity of the layer as a value from 1 to 0. Defaults to 1.
        ''' </summary>
        Public Property Opacity As Double

        ''' <summary>
        ''' An image element. Will only contain a source property.
        ''' </summary>
        Public Property Image As TmxImage

        ''' <summary>
        ''' A list of properties.
        ''' </summary>
        Public Property Properties As PropertyDict

#End Region

        Sub New(xImageLayer As XElement, Optional tmxDir As String = "")
            ' A missing name yields Nothing.
            Name = xImageLayer.Attribute("name")
            ' Neither attribute is saved when it is 0.
            Width = If(CType(xImageLayer.Attribute("width"), Integer?), 0)
            Height = If(CType(xImageLayer.Attribute("height"), Integer?), 0)
            ' Nullable conversion gives Nothing when the attribute is absent, so If falls back to
            ' the default. Boolean accepts "0" and "1" as well as "true" and "false".
            Visible = If(CType(xImageLayer.Attribute("visible"), Boolean?), True)
            Opacity = If(CType(xImageLayer.Attribute("opacity"), Double?), 1.0)
            Image = New TmxImage(xImageLayer.Element("image"), tmxDir)
            ' Element returns Nothing when there is no properties child; PropertyDict receives
            ' that value unchanged.
            Properties = New PropertyDict(xImageLayer.Element("properties"))
        End Sub
    End Class
End Namespace
