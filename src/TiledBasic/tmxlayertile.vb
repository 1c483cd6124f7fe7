#Region "Imports"

Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq
#End Region

Namespace Global.TiledBasic
    ''' <summary>
    ''' One cell of a tile layer. The top three bits of a raw gid are its flip flags.
    ''' </summary>
    Public Class TmxLayerTile
        Public Const FLIPPED_HORIZONTALLY_FLAG As UInt32 = &H80000000UI
        Public Const FLIPPED_VERTICALLY_FLAG As UInt32 = &H40000000UI
        Public Const FLIPPED_DIAGONALLY_FLAG As UInt32 = &H20000000UI

        Public Property Gid As Integer
        Public Property X As Integer
        Public Property Y As Integer
        Public Property HorizontalFlip As Boolean
        Public Property VerticalFlip As Boolean

        Public Sub New(rawGid As UInt32, x As Integer, y As Integer)
            Me.X = x
            Me.Y = y
            HorizontalFlip = (rawGid And FLIPPED_HORIZONTALLY_FLAG) <> 0
            VerticalFlip = (rawGid And FLIPPED_VERTICALLY_FLAG) <> 0
            Gid = CInt(rawGid And Not (FLIPPED_HORIZONTALLY_FLAG Or FLIPPED_VERTICALLY_FLAG Or FLIPPED_DIAGONALLY_FLAG))
        End Sub
    End Class

    ''' <summary>
    ''' The bytes of a base64 data element, decompressed after its "compression" attribute.
    ''' </summary>
    Public Class TmxBase64Data
        Public Property Data As Stream

        Public Sub New(xData As XElement)
            Data = New MemoryStream(Convert.FromBase64String(xData.Value.Trim()), False)
            Dim compression As String = xData.Attribute("compression")
            If compression = "gzip" Then
                Data = New GZipStream(Data, CompressionMode.Decompress)
            ElseIf compression = "zlib" Then
                ' zlib is deflate behind a two-byte header.
                Data.Position = 2
                Data = New DeflateStream(Data, CompressionMode.Decompress)
            ElseIf compression IsNot Nothing Then
                Throw New Exception("TmxBase64Data: Unknown compression.")
            End If
        End Sub
    End Class
End Namespace
