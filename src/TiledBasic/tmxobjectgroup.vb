#Region "Imports"

Imports System.Xml.Linq
#End Region

Namespace Global.TiledBasic
    Public Class TmxObjectGroup
        Implements ITmxElement

        Public Property Name As String Implements ITmxElement.Name
        Public Property Objects As List(Of TmxObject)

        Public Sub New(xObjectGroup As XElement)
            Name = xObjectGroup.Attribute("name")
            ' Each object child becomes a TmxObject, kept in document order; a group with no
            ' objects gets an empty list.
            Objects = xObjectGroup.Elements("object").Select(Function(e) New TmxObject(e)).ToList()
        End Sub
    End Class

    Public Class TmxObject
        Public Property Name As String
        ''' <summary>
        ''' The object's position in pixels.
        ''' </summary>
        Public Property X As Double
        Public Property Y As Double

        Public Sub New(xObject As XElement)
            ' A missing name attribute leaves Name as Nothing.
            Name = xObject.Attribute("name")
            ' The x and y attributes convert to Double, so fractional pixel positions such as 16.5
            ' are kept.
            X = xObject.Attribute("x")
            Y = xObject.Attribute("y")
        End Sub
    End Class
End Namespace
