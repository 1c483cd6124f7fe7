' A map tile that holds a bitmap and a per-pixel solidity grid taken from alpha. Bitmap and both
' flip flags must be set before BuildSolidityMap runs. It marks every pixel with nonzero alpha as
' solid and sets IsTransparent and IsWalkable only when every pixel is fully transparent. It then
' mirrors the grid as the flags ask.
Imports System.Drawing

Public Class Tile
	Public ReadOnly Property SolidityMap As Boolean(,)
	Public Property HorizontalFlip As Boolean
	Public Property VerticalFlip As Boolean
	Public Property Bitmap As Bitmap
	Public ReadOnly Property X As Integer
	Public ReadOnly Property Y As Integer
	Public ReadOnly Property Location As Point
	Public ReadOnly Property IsTransparent As Boolean
	Public ReadOnly Property IsWalkable As Boolean
	Public Property IsExplored As Boolean

	Sub New(inX As Integer, inY As Integer, MapLocation As Point)
		X = inX
		Y = inY
		IsTransparent = False
		' Both flags stay False until BuildSolidityMap works them out.
		IsWalkable = False
		Location = MapLocation
	End Sub

	Public Sub BuildSolidityMap()
		' ReDim sizes the grid to the bitmap, indexed (x, y).
		ReDim _SolidityMap(_Bitmap.Width - 1, _Bitmap.Height - 1)
		_IsTransparent = True
		_IsWalkable = True
		For xi As Integer = 0 To _Bitmap.Width - 1
			For yi As Integer = 0 To _Bitmap.Height - 1
				Dim px As Boolean = _Bitmap.GetPixel(xi, yi).A <> 0
				_SolidityMap(xi, yi) = px
				' One solid pixel makes the whole tile solid.
				_IsTransparent = _IsTransparent AndAlso Not px
				_IsWalkable = _IsWalkable AndAlso Not px
			Next
		Next

		'Flip it horizontally if the variable is true
		If _HorizontalFlip Then
			Dim NewSolidityMap(_Bitmap.Width - 1, _Bitmap.Height - 1) As Boolean
			Dim CurrentPixel As Integer = _Bitmap.Width - 1
			For xi As Integer = 0 To _Bitmap.Width - 1
				For yi As Integer = 0 To _Bitmap.Height - 1
					' Column xi takes source column Width-1-xi; for example, at width 32, column 0
					' takes column 31. SolidityMap reads the same array as _SolidityMap.
					NewSolidityMap(xi, yi) = SolidityMap(CurrentPixel, yi)
				Next
				CurrentPixel -= 1
			Next
			_SolidityMap = NewSolidityMap
		End If

		'Flip it vertically if the variable is true
		If _VerticalFlip Then
			' This runs after the horizontal flip, so setting both flags turns the grid 180
			' degrees.
			Dim NewSolidityMap(_Bitmap.Width - 1, _Bitmap.Height - 1) As Boolean
			Dim CurrentPixel As Integer = _Bitmap.Height - 1
			For yi As Integer = 0 To _Bitmap.Height - 1
				For xi As Integer = 0 To _Bitmap.Width - 1
					NewSolidityMap(xi, yi) = SolidityMap(xi, CurrentPixel)
				Next
				CurrentPixel -= 1
			Next
			_SolidityMap = NewSolidityMap
		End If
	End Sub
End Class
