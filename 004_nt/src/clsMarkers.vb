''' <summary>
''' Tracks a text selection with two marker positions, where -1 means unset: no marker gives
''' invalid, one gives a single character and two give an inclusive block from _m1 to _m2. start,
''' behind and length derive the selection bounds from this state. SetTo, Qwert_MoveOrSet and clear
''' change the markers and raise MarkersChanged; shift moves them without raising the event.
''' </summary>
Class clsMarkers

    Private _m1 As Integer = -1
    Private _m2 As Integer = -1

    Public Event MarkersChanged()

    Public Sub New()
        MyBase.New()
        ' Routing through clear sets both markers to -1 and raises MarkersChanged, before any
        ' handler can be attached.
        Me.clear()
    End Sub

    Public ReadOnly Property status() As enStatus
        Get
            If (_m1 >= 0 And _m2 >= 0) Then
                Return enStatus.block
            ElseIf (_m1 < 0 And _m2 < 0) Then
                Return enStatus.invalid
            Else
                Return enStatus.single_char
            End If
        End Get
    End Property

    Public ReadOnly Property length() As Integer
        Get
            Select Case status
                Case enStatus.invalid
                    Return 0
                Case enStatus.single_char
                    Return 1
                Case enStatus.block
                    ' Both ends are inclusive, so markers 3 and 7 give a length of 5.
                    Return _m2 - _m1 + 1
            End Select
        End Get
    End Property

    Public ReadOnly Property start() As Integer
        Get
            Select Case status
                Case enStatus.invalid
                    Return -1
                Case Else
                    Return _m1
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Position just after the selection: a block 3..7 gives 8, and a single character at 4 gives
    ''' 5.
    ''' </summary>
    Public ReadOnly Property behind() As Integer
        Get
            Select Case status
                Case enStatus.invalid
                    Return -1
                Case enStatus.single_char
                    Return _m1 + 1
                Case enStatus.block
                    Return _m2 + 1
            End Select
        End Get
    End Property


#Region "Setter"


    Public Sub clear()

        _m1 = -1
        _m2 = -1
        RaiseEvent MarkersChanged()

    End Sub

    ''' <summary>
    ''' -100 marks a one-argument call: the first call sets _m1, the second sets _m2, and a third
    ''' starts over with only _m1. For example, SetTo(9) then SetTo(4) gives 9 and 4, which sort
    ''' turns into the block 4..9.
    ''' </summary>
    Public Sub SetTo(ByVal m1 As Integer, Optional ByVal m2 As Integer = -100)

        If (m2 = -100) Then

            If (_m1 < 0) Then

                _m1 = m1

            ElseIf (_m2 < 0) Then

                _m2 = m1

            Else

                _m1 = m1
                _m2 = -1

            End If

        Else

            _m1 = m1
            _m2 = m2

        End If

        sort()

        RaiseEvent MarkersChanged()

    End Sub


    ''' <summary>
    ''' Extends a selection as the cursor moves from oldcursor to newcursor. If the cursor was just
    ''' behind the selection, the start is kept and the end follows the cursor; if it was at the
    ''' start, the end is kept. Otherwise a new selection starts at oldcursor, and a nonzero oldlen
    ''' is reset to 0 and reported through ClearedMarking.
    ''' </summary>
    Public Sub Qwert_MoveOrSet(ByVal oldcursor As Integer, ByVal newcursor As Integer, ByRef oldlen As Integer, ByRef ClearedMarking As Boolean)

        Dim m1, m2 As Integer

        Dim RightHanded As Boolean = newcursor < oldcursor

        Dim SetMode As Integer = 0
        ClearedMarking = False

        If (status = enStatus.invalid) Then
            SetMode = 0
        ElseIf (oldcursor = Me.behind) Then
            SetMode = 1
        ElseIf (oldcursor = Me.start) Then
            SetMode = 2
        Else
            SetMode = 0
        End If

        Select Case SetMode
            Case 0
                m1 = oldcursor
                m2 = newcursor
                If (oldlen <> 0) Then
                    ClearedMarking = True
                    oldlen = 0
                End If
            Case 1
                m1 = Me.start
                m2 = newcursor
            Case 2
                m1 = newcursor
                m2 = Me.behind
        End Select

        ' The cursor range is half-open, so the end moves back by one: equal positions clear the
        ' selection and adjacent ones give a single character. For example, from invalid with 3 to
        ' 7 the result is 3..6 and behind is 7; moving on from 7 to 9 then matches behind and
        ' gives 3..8.
        _m1 = Min(m1, m2)
        _m2 = Max(m1, m2)
        If (_m1 = _m2) Then
            Me.clear()
        ElseIf (_m2 = _m1 + 1) Then
            _m2 = -1
        Else
            _m2 -= 1
        End If

        RaiseEvent MarkersChanged()

    End Sub

    Private Function Min(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a <= b) Then
            Return a
        End If
        Return b
    End Function

    Private Function Max(ByVal a As Integer, ByVal b As Integer) As Integer
        If (a >= b) Then
            Return a
        End If
        Return b
    End Function

    ''' <summary>
    ''' Moves every marker at or after start by delta, and a marker that drops below 0 becomes unset
    ''' (-1); no event is raised.
    ''' </summary>
    Public Sub shift(ByVal start As Integer, ByVal delta As Integer)
        If (_m1 >= start) Then _m1 += delta
        If (_m2 >= start) Then _m2 += delta
        If (_m1 < 0) Then _m1 = -1
        If (_m2 < 0) Then _m2 = -1
    End Sub


    ''' <summary>
    ''' Orders the markers so that _m1 &lt;= _m2, and moves a lone _m2 into _m1 when only _m2 is
    ''' set, so that start returns a real position.
    ''' </summary>
    Private Sub sort()
        If (_m2 < 0) Then Return
        If (_m1 < 0 Or _m2 < _m1) Then
            Dim tmp As Integer = _m1
            _m1 = _m2
            _m2 = tmp
        End If
    End Sub

#End Region


#Region "enums"

    Public Enum enStatus As Integer
        invalid = 0
        single_char = 1
        block = 2
    End Enum

#End Region

End Class
