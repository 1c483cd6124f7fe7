Option Explicit On

Imports System.Drawing

''' <summary>
''' Shared features for all sprites
''' </summary>
Public MustInherit Class Sprite
    ''' <summary>
    ''' Not read by Update, so it has no effect on the source offsets or on the CurrentPosition
    ''' size.
    ''' </summary>
    Protected Property Scale As Double = 0.25

    'Position Variables
    Protected Friend Property X As Integer = 100
    Protected Friend Property Y As Integer = 100

    Public Property Width() As Integer = 32
    Public Property Height() As Integer = 32

    'Source Position Variables
    Protected Friend Property SourceX As Integer
    Protected Friend Property SourceY As Integer
    Protected Friend Property FrameDirection As Integer
    Protected Friend Property FrameCount As Integer

    ''' <summary>
    ''' 0 wraps back to frame 0 after the last frame; 1 plays forward, then backward.
    ''' </summary>
    Private _LoopType As Integer
    Private _LoopDirection As Integer = 1
    Private _CurrentFrame As Integer
    ''' <summary>
    ''' Update advances one frame every _FrameDelay + 1 calls, e.g. 10 gives 11 calls per frame.
    ''' </summary>
    Private _FrameDelay As Integer = 10 ' set the lower the faster
    Private _CurrentDelay As Integer

    ''' <summary>
    ''' Starts at 0, so the first Update compares X against 0; with X at its default 100 the
    ''' sprite turns Right.
    ''' </summary>
    Private _LastX As Integer
    Private _LastY As Integer
    ''' <summary>
    ''' Down keeps the sprite facing the viewer until it first moves.
    ''' </summary>
    Private _LastKeyCode As GameKeys = GameKeys.Down

    Friend Property Image As Bitmap

    Friend ReadOnly Property CurrentPosition As Rectangle

    Friend ReadOnly Property CurrentX As Integer
    Friend ReadOnly Property CurrentY As Integer


    ''' <summary>
    ''' Loads code for Sprite class
    ''' </summary>
    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Loads code for Sprite class and loads some values
    ''' </summary>
    ''' <param name="inX">Location on screen to place X coord</param>
    ''' <param name="inY">Location on screen to place Y coord</param>
    ''' <param name="inWidth">How wide is the sprite image (original image)</param>
    ''' <param name="inHeight">How high is the sprite image (original image)</param>
    ''' <param name="frameDirection">to move through the image file, either across or straight down 0=down, 1=accross</param>
    ''' <param name="frameCount">how any images there are to cycle through in direction above</param>
    ''' <param name="frameDelay">set the lower the faster</param>
    ''' <param name="inImage">starting image sequence to play back</param>
    Public Sub New(inX As Integer, inY As Integer, inWidth As Integer, inHeight As Integer, frameDirection As Integer, frameCount As Integer, frameDelay As Integer, inImage As Bitmap)
        MyBase.New()
        SourceX = inX
        SourceY = inY
        Width = inWidth
        Height = inHeight
        Me.FrameDirection = frameDirection
        Me.FrameCount = frameCount
        _FrameDelay = frameDelay
        Image = inImage
        ' Resets the animation so a new sprite starts on frame 0, playing forward.
        Me._CurrentFrame = 0
        Me._LoopType = 0
        Me._CurrentDelay = 0
        Me._LoopDirection = 1
    End Sub

    ''' <summary>
    ''' Set Sprite Loop Type: 0=don't: 1=ping pong
    ''' </summary>
    ''' <param name="inLoopType"></param>
    Public Sub SetLoopType(ByVal inLoopType As Integer)
        ' Values other than 0 or 1 are ignored and the current loop type is kept.
        If inLoopType >= 0 AndAlso inLoopType <= 1 Then
            _LoopType = inLoopType
            ' Wrapping only plays forward.
            If _LoopType = 0 Then _LoopDirection = 1
        End If
    End Sub

    Public Overridable Sub Update()
        'Frame Speed
        If _CurrentDelay >= _FrameDelay Then
            _CurrentDelay = 0
            _CurrentFrame += _LoopDirection
            ' _FrameCount is the backing field of FrameCount.
            If _CurrentFrame >= _FrameCount AndAlso _LoopType = 0 Then _CurrentFrame = 0
            If _CurrentFrame >= _FrameCount AndAlso _LoopType = 1 Then
                _LoopDirection *= -1
                _CurrentFrame = _FrameCount - 1
            End If
            If _CurrentFrame < 0 AndAlso _LoopType = 1 Then
                _LoopDirection *= -1
                ' Frame 0 is shown once per bounce, then play resumes forward from frame 1.
                _CurrentFrame = 1
            End If
        Else
            _CurrentDelay += 1
        End If

        'Default Sprite no facing position
        Dim xPos As Integer = SourceX
        Dim yPos As Integer


        'Detect which side character should faced to check animation
        Dim currentKeyCode As GameKeys = _LastKeyCode
        'current position if compared against last position
        Select Case True
            Case X > _LastX
                currentKeyCode = GameKeys.Right
            Case X < _LastX
                currentKeyCode = GameKeys.Left
            Case Y > _LastY
                currentKeyCode = GameKeys.Down
            Case Y < _LastY
                currentKeyCode = GameKeys.Up
        End Select

        Select Case currentKeyCode
            Case GameKeys.Up
                ' Rows are source offsets: 0 down, 32 left, 64 right, 96 up. This overwrites
                ' the SourceY given to the constructor.
                SourceY = 96 'Set 64 or 96 to face to the up
            Case GameKeys.Left
                SourceY = 32 ' or 33
            Case GameKeys.Right
                SourceY = 64
            Case Else
                SourceY = 0 'reset to face toward the user, don't move
        End Select
        yPos = SourceY
        _LastKeyCode = currentKeyCode

        'Calculate direction to move
        If FrameDirection = 0 Then
            ' Example: facing Right (64), frame 2, width 32, FrameDirection 1 gives CurrentX =
            ' SourceX + 64 and CurrentY = 64.
            yPos += _CurrentFrame * _Height
        Else
            xPos += _CurrentFrame * _Width
        End If
        ' Saved after the comparison, so the next Update detects movement made since this one.
        _LastX = X
        _LastY = Y
        ' Screen rectangle is offset by Configuration.X and Configuration.Y, and uses the
        ' unscaled Width and Height.
        _CurrentPosition = New Rectangle(New Point(CInt(X + Configuration.X), CInt(Y + Configuration.Y)), New Size(_Width, _Height))
        _CurrentX = xPos
        _CurrentY = yPos

    End Sub

    Public Overridable Sub Initialize()

    End Sub

End Class
