''' <summary>
''' Wraps the Windows multimedia timer so that Tick fires every Interval milliseconds on a system
''' thread rather than the UI thread. Start replaces any running timer and Stop kills it. The
''' callback delegate is held in a field for as long as native code may call it.
''' </summary>
Public Class MultimediaTimer
    Private Delegate Sub TimeProc(id As Integer, msg As Integer, user As Integer, param1 As Integer, param2 As Integer)

    ' api declarations:
    Private Declare Function timeSetEvent Lib "winmm.dll" (ByVal interval As Integer, ByVal resolution As Integer, ByVal proc As TimeProc, ByVal user As Integer, ByVal mode As Integer) As Integer
    Private Declare Function timeKillEvent Lib "winmm.dll" (ByVal id As Integer) As Integer

    Public Event Tick(e As EventArgs)

    Private _TimerID As Integer = 0
    Private _Interval As Integer
    ''' <summary>
    ''' Mode 1 makes the native event periodic rather than one-shot.
    ''' </summary>
    Private _Mode As Integer = 1
    ''' <summary>
    ''' Kept in a field so the delegate handed to native code is not garbage-collected while the
    ''' timer runs.
    ''' </summary>
    Private _Tick As TimeProc

    Public Property Interval As Integer
        Set(value As Integer)
            ' A new interval takes effect only at the next Start.
            _Interval = value
        End Set
        Get
            Return _Interval
        End Get
    End Property

    Public Sub New(Interval As Integer)
        _Interval = Interval
        _Tick = AddressOf callback
    End Sub

    Public Sub New()
        _Tick = AddressOf callback
    End Sub

    Public Sub Start()
        If _TimerID <> 0 Then
            timeKillEvent(_TimerID)
        End If

        ' Resolution 1 asks for 1 ms accuracy; a returned 0 means no timer was created, and Stop
        ' then does nothing.
        _TimerID = timeSetEvent(_Interval, 1, _Tick, 0, _Mode)
    End Sub

    Public Sub [Stop]()
        If _TimerID <> 0 Then
            timeKillEvent(_TimerID)
            _TimerID = 0
        End If
    End Sub

    Protected Overridable Sub OnTick(e As EventArgs)
        RaiseEvent Tick(e)

        ' this code event runs in a thread, so if
        ' you want to do any GUI work in here, please
        ' use System.Windows.Form.Control.Invoke on the form
    End Sub

    Private Sub callback(id As Integer, msg As Integer, user As Integer, param1 As Integer, param2 As Integer)
        OnTick(EventArgs.Empty)
    End Sub
End Class
