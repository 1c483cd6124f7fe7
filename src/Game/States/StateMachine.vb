' Drives one owner through its states. Update runs an optional global state and then the current
' one. Each of these runs Enter on its first update and Execute on every update after that.
' ChangeState swaps states at once and remembers the old one, so RevertToPreviousState can go
' back. HandleMessage offers a telegram to the current state before the global one.
Imports WestWorld.Game.Entities

Namespace Game.States
    Public Class StateMachine(Of T)
        Private _Current As State(Of T)
        Private _Previous As State(Of T)

        Public Property Owner As T
        ''' <summary>
        ''' Setting through the property clears Initialized, so the next Update calls Enter rather
        ''' than Execute; assigning Nothing throws when the flag is cleared.
        ''' </summary>
        Public Property Current As State(Of T)
            Set(value As State(Of T))
                _Current = value
                _Current.Initialized = False
            End Set
            Get
                Return _Current
            End Get
        End Property

        Public Property Previous As State(Of T)
            Set(value As State(Of T))
                _Previous = value
                _Previous.Initialized = False
            End Set
            Get
                Return _Previous
            End Get
        End Property

        Public Property [Global] As State(Of T)
        Public Sub New(owner As T)
            _Owner = owner
            _Current = Nothing
            _Previous = Nothing
            _Global = Nothing
        End Sub

        Public Sub Update()
            If _Global IsNot Nothing Then
                If _Global.Initialized Then
                    _Global.Execute(_Owner)
                Else
                    _Global.Enter(_Owner)
                    _Global.Initialized = True
                End If
            End If

            If _Current IsNot Nothing Then
                If _Current.Initialized Then
                    _Current.Execute(_Owner)
                Else
                    _Current.Enter(_Owner)
                    _Current.Initialized = True
                End If
            End If
        End Sub
        ''' <summary>
        ''' This needs a current state, because its Exit is called first. Enter runs here
        ''' immediately, so the next Update runs Execute.
        ''' </summary>
        Public Sub ChangeState(pNewState As State(Of T))
            ' The outgoing state is saved before its Exit runs, and the field is used rather than
            ' the Previous property, so the saved state keeps its Initialized flag.
            _Previous = _Current
            _Current.Exit(_Owner)
            _Current = pNewState
            _Current.Enter(_Owner)
            _Current.Initialized = True
        End Sub

        ''' <summary>
        ''' Reverting also stores the state being left as the new previous state, so two reverts in
        ''' a row move back and forth between the same two states.
        ''' </summary>
        Public Sub RevertToPreviousState()
            ChangeState(_Previous)
        End Sub

        Public Function Compare(st As State(Of T)) As Boolean
            Return _Current Is st
        End Function

        Public Function HandleMessage(msg As Telegram) As Boolean
            ' The current state has priority: the global state only sees a telegram the current
            ' state returned False for.
            If _Current IsNot Nothing AndAlso _Current.OnMessage(_Owner, msg) Then Return True
            If _Global IsNot Nothing AndAlso _Global.OnMessage(_Owner, msg) Then Return True
            Return False
        End Function
    End Class
End Namespace
