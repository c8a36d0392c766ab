''' <summary>
''' Scores a 15 by 15 five-in-a-row board by cutting it into 72 straight lines of at least five
''' cells and matching each line, from each side's view, against fixed stone patterns. mVectors
''' builds the lines and a map from each cell index (y * 15 + x) to the lines through it. mVector
''' reads one line's cells from the board, and EvaluateShape reports the strongest pattern found as
''' a LinkInfo code plus some empty cells of the match. mVectors.Evaluate re-reads only lines whose
''' update flag is set, sorts the cached codes for the player and the opponent into buckets, and
''' turns them into a score. It also fills lnkinf with the deciding lines when a four or three
''' settles the result.
''' </summary>
Public Class mVector
    ''' <summary>
    ''' Dirty flag: mVectors.Evaluate re-reads this line only while it is True and then clears it,
    ''' so an unflagged line keeps its cached linkInfs, and a new line reads as code 0 for both
    ''' sides.
    ''' </summary>
    Public update As Boolean
    Public linkInfs(1) As LinkInfo ' 0 represents p.1 is x, p.2 is o, 1 vice versa
    ''' <summary>
    ''' Board cell indices (y * 15 + x) in walking order along the line; every position
    ''' EvaluateShape reports is an offset into this array.
    ''' </summary>
    Public ps() As Byte
    Public pipecount(1) As Byte

    ''' <summary>
    ''' ps shares the passed array rather than copying it; both views start as code 0 with no empty
    ''' cells listed.
    ''' </summary>
    Sub New(ByVal parr() As Byte)
        ps = parr
        linkInfs(0) = New LinkInfo
        linkInfs(1) = New LinkInfo
    End Sub

    ''' <summary>
    ''' Replaces linkInfs with new LinkInfo objects rather than updating the old ones, so references
    ''' handed out earlier, such as entries in mVectors.lnkinf, keep their old contents.
    ''' </summary>
    Sub Evaluate(ByVal ucpc As mBitBoard)
        Dim lenp As Integer = ps.Length - 1
        Dim pc(lenp) As Byte
        Dim revpc(lenp) As Byte
        ' A Get of 1 becomes 2 (enemy) in pc and a Get of 0 becomes 1 (own), so linkInfs(0) is the
        ' view of the side for which Get returns 0. revpc swaps the two, and any other Get value
        ' counts as empty. pipecount counts each side's stones on the line as it is read.
        pipecount(0) = 0 : pipecount(1) = 0
        For i As Integer = 0 To lenp

            ' Player 1: X; Player 2: O
            If ucpc.Get(ps(i)) = 1 Then
                pc(i) = 2
                revpc(i) = 1
                pipecount(1) += 1
            ElseIf ucpc.Get(ps(i)) = 0 Then
                pc(i) = 1
                revpc(i) = 2
                pipecount(0) += 1
            Else
                pc(i) = 0
                revpc(i) = 0
            End If

        Next
        ' EvaluateShape reports empty cells as offsets into pc, so each is rewritten in place into
        ' the board index at that offset, e.g. offset 2 on a line whose ps starts 60, 46, 32
        ' becomes 32; with cqpend at -1 (codes 60, 50, 0) the loop does not run.
        linkInfs(0) = EvaluateShape(pc, 0, lenp, pipecount(0))
        For i As Integer = 0 To linkInfs(0).cqpend
            linkInfs(0).cqp(i) = ps(linkInfs(0).cqp(i))
        Next
        linkInfs(1) = EvaluateShape(revpc, 0, lenp, pipecount(1))
        For i As Integer = 0 To linkInfs(1).cqpend
            linkInfs(1).cqp(i) = ps(linkInfs(1).cqp(i))
        Next
    End Sub

#Region "Internal funcs"
    ''' <summary>
    ''' Slides pattern l along inf and returns the leftmost offset where every element matches
    ''' exactly, in count, or -1 and False when none does. Patterns hold only 0 and 1, so an enemy
    ''' stone (2) inside the window blocks a match and the line's ends act as walls. Offsets are
    ''' counted from index 0 of inf.
    ''' </summary>
    Private Shared Function CompareArray(ByVal inf() As Byte, ByVal infstart As Integer,
                                         ByVal infend As Integer, ByVal l() As Byte,
                                         ByRef count As Integer) As Boolean
        ' For a 15-cell line and a 6-element pattern shift is 9, so offsets 0 to 9 are tried; a
        ' negative shift, e.g. a 7-cell pattern on a 5-cell diagonal, means nothing can fit.
        Dim shift As Integer = infend - infstart + 1 - l.Length
        If shift < 0 Then Return False
        Dim bret As Boolean
        For i As Integer = 0 To shift
            bret = True
            For m As Integer = 0 To l.Length - 1
                If inf(m + i) <> l(m) Then
                    bret = False
                    Exit For
                End If
            Next m
            ' After check
            If bret Then
                ' b0 count from 0, while pi count from 1, hence the different
                count = i
                Return True
            End If
        Next i
        count = -1
        Return False
    End Function

    ''' <summary>
    ''' Runs of six to nine own stones; any match yields code 60.
    ''' </summary>
    Private Shared mll1() As Byte = {1, 1, 1, 1, 1, 1}
    Private Shared mll2() As Byte = {1, 1, 1, 1, 1, 1, 1}
    Private Shared mll3() As Byte = {1, 1, 1, 1, 1, 1, 1, 1}
    Private Shared mll4() As Byte = {1, 1, 1, 1, 1, 1, 1, 1, 1}

    Private Shared ml5() As Byte = {1, 1, 1, 1, 1} ' This is the most valuable situation without defense

    Private Shared ml42() As Byte = {0, 1, 1, 1, 1, 0} ' Live 4

    ''' <summary>
    ''' Four own stones and one empty in a five-cell window; the single listed cell is that empty,
    ''' at offset 0, 1, 2, 3 or 4 for forms a to e.
    ''' </summary>
    Private Shared ml41a() As Byte = {0, 1, 1, 1, 1} _
    , ml41b() As Byte = {1, 0, 1, 1, 1} _
    , ml41c() As Byte = {1, 1, 0, 1, 1} _
    , ml41d() As Byte = {1, 1, 1, 0, 1} _
    , ml41e() As Byte = {1, 1, 1, 1, 0} ' Dead 4

    ''' <summary>
    ''' Seven-cell and six-cell live-three windows; every listed offset is an empty cell of the
    ''' window, three or four of them per form.
    ''' </summary>
    Private Shared ml32a() As Byte = {0, 0, 1, 1, 1, 0, 0} _
    , ml32b() As Byte = {0, 0, 1, 1, 0, 1, 0} _
    , ml32c() As Byte = {0, 1, 0, 1, 1, 0, 0} _
    , ml32d() As Byte = {0, 0, 1, 1, 1, 0} _
    , ml32e() As Byte = {0, 1, 0, 1, 1, 0} _
    , ml32f() As Byte = {0, 1, 1, 0, 1, 0} _
    , ml32g() As Byte = {0, 1, 1, 1, 0, 0} ' Live 3

    ''' <summary>
    ''' Three own stones in a five-cell window, reached only after every live-three form has failed;
    ''' each yields code 31 and two empty cells.
    ''' </summary>
    Private Shared ml31a() As Byte = {0, 0, 1, 1, 1} _
    , ml31b() As Byte = {1, 1, 1, 0, 0} _
    , ml31c() As Byte = {0, 1, 1, 0, 1} _
    , ml31d() As Byte = {0, 1, 0, 1, 1}

    ''' <summary>
    ''' Two-stone windows yielding code 22; ml22a, ml22c, ml22d and ml22e list only three of their
    ''' four empty cells.
    ''' </summary>
    Private Shared ml22a() As Byte = {0, 1, 1, 0, 0, 0} _
    , ml22b() As Byte = {0, 0, 1, 1, 0, 0} _
    , ml22c() As Byte = {0, 0, 0, 1, 1, 0} _
    , ml22d() As Byte = {0, 1, 0, 1, 0, 0} _
    , ml22e() As Byte = {0, 0, 1, 0, 1, 0} _
    , ml22f() As Byte = {0, 1, 1, 0, 0} _
    , ml22g() As Byte = {0, 0, 1, 1, 0} _
    , ml22h() As Byte = {0, 1, 0, 1, 0} ' Live 2, with safe situation

    ''' <summary>
    ''' Two adjacent stones at one end of a five-cell window, yielding code 21; these are the last
    ''' shapes tried.
    ''' </summary>
    Private Shared ml21a() As Byte = {1, 1, 0, 0, 0} _
    , ml21b() As Byte = {0, 0, 0, 1, 1}
#End Region
    ' Nah, we can at most analyze part of the situation
    Private Shared Function EvaluateShape(ByVal inf() As Byte, ByVal infstart As Integer,
                                          ByVal infend As Integer,
                                          ByVal pipecount As Byte) As LinkInfo
        ' Tries the pattern groups from strongest to weakest and returns on the first hit, so each
        ' view of a line gets one code even when it holds several shapes. Each group is gated by
        ' pipecount, the side's stone total on the whole line, because a pattern with k own stones
        ' cannot match with fewer. The stones need not be adjacent, so passing a gate does not
        ' ensure a match.
        Dim ret As New LinkInfo _
            , shiftedby As Integer
        Dim compret As Boolean
        ' 1 stands for our pipe and 2 stands for enemy's pipe
        ' infstart is in 0, while infend is always not

        If pipecount > 5 Then
            ' Link 6 or more
            compret = CompareArray(inf, infstart, infend, mll1, shiftedby)
            ' Overlines and fives return with no empty cells, so cqpend stays -1.
            If compret Then
                ret.lnk = 60
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, mll2, shiftedby)
            If compret Then
                ret.lnk = 60
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, mll3, shiftedby)
            If compret Then
                ret.lnk = 60
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, mll4, shiftedby)
            If compret Then
                ret.lnk = 60
                Return ret
            End If
            ' No else...
        End If ' 5 should be the last
        If pipecount > 4 Then
            compret = CompareArray(inf, infstart, infend, ml5, shiftedby)
            If compret Then
                ret.lnk = 50
                Return ret
            End If
        End If ' Or we fall into another pipecount case

        If pipecount > 3 Then
            ' ml42 must precede the dead-four forms because its window contains both ml41a and
            ' ml41e; both ends of the live four are listed.
            compret = CompareArray(inf, infstart, infend, ml42, shiftedby)
            If compret Then
                ret.lnk = 42
                ' Worked case: a line read as 2,0,1,1,1,1,0 matches at shiftedby 1, so offsets 1
                ' and 6 are listed.
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 5
                ret.cqpend = 1
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml41a, shiftedby)
            If compret Then
                ret.lnk = 41
                ret.cqp(0) = shiftedby
                ret.cqpend = 0
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml41b, shiftedby)
            If compret Then
                ret.lnk = 41
                ret.cqp(0) = shiftedby + 1
                ret.cqpend = 0
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml41c, shiftedby)
            If compret Then
                ret.lnk = 41
                ret.cqp(0) = shiftedby + 2
                ret.cqpend = 0
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml41d, shiftedby)
            If compret Then
                ret.lnk = 41
                ret.cqp(0) = shiftedby + 3
                ret.cqpend = 0
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml41e, shiftedby)
            If compret Then
                ret.lnk = 41
                ret.cqp(0) = shiftedby + 4
                ret.cqpend = 0
                Return ret
            End If
            ' No else...
        End If ' 4 cases

        If pipecount > 2 Then
            ' Longer forms are tried first, so 0,0,1,1,1,0,0 is reported through ml32a with four
            ' empties rather than through the six-cell ml32d or ml32g.
            compret = CompareArray(inf, infstart, infend, ml32a, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 5
                ret.cqp(3) = shiftedby + 6
                ret.cqpend = 3
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml32b, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 4
                ret.cqp(3) = shiftedby + 6
                ret.cqpend = 3
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml32c, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 2
                ret.cqp(2) = shiftedby + 5
                ret.cqp(3) = shiftedby + 6
                ret.cqpend = 3
                Return ret
            End If

            compret = CompareArray(inf, infstart, infend, ml32d, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml32e, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 2
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml32f, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 3
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml32g, shiftedby)
            If compret Then
                ret.lnk = 32
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 4
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If

            ' Worked case: 2,0,0,1,1,1,2 fails every live-three form, then matches ml31a at offset
            ' 1, listing offsets 1 and 2.
            compret = CompareArray(inf, infstart, infend, ml31a, shiftedby)
            If compret Then
                ret.lnk = 31
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqpend = 1
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml31b, shiftedby)
            If compret Then
                ret.lnk = 31
                ret.cqp(0) = shiftedby + 3
                ret.cqp(1) = shiftedby + 4
                ret.cqpend = 1
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml31c, shiftedby)
            If compret Then
                ret.lnk = 31
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 3
                ret.cqpend = 1
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml31d, shiftedby)
            If compret Then
                ret.lnk = 31
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 2
                ret.cqpend = 1
                Return ret
            End If
            ' No else...
        End If ' 3 cases

        ' Lines with three or more own stones that matched nothing above also reach this group,
        ' since each gate asks only for at least that many stones.
        If pipecount > 1 Then
            compret = CompareArray(inf, infstart, infend, ml22a, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 3
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22b, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 4
                ret.cqp(3) = shiftedby + 5
                ret.cqpend = 3
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22c, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby + 1
                ret.cqp(1) = shiftedby + 2
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22d, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 2
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22e, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby + 1
                ret.cqp(1) = shiftedby + 3
                ret.cqp(2) = shiftedby + 5
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22f, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 3
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22g, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml22h, shiftedby)
            If compret Then
                ret.lnk = 22
                ret.cqp(0) = shiftedby
                ret.cqp(1) = shiftedby + 2
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If

            compret = CompareArray(inf, infstart, infend, ml21a, shiftedby)
            If compret Then
                ret.lnk = 21
                ret.cqp(0) = shiftedby + 2
                ret.cqp(1) = shiftedby + 3
                ret.cqp(2) = shiftedby + 4
                ret.cqpend = 2
                Return ret
            End If
            compret = CompareArray(inf, infstart, infend, ml21b, shiftedby)
            If compret Then
                ret.lnk = 21
                ret.cqp(0) = shiftedby + 0
                ret.cqp(1) = shiftedby + 1
                ret.cqp(2) = shiftedby + 2
                ret.cqpend = 2
                Return ret
            End If
            ' No else...
        End If ' 2 case

        ' A line with fewer than two own stones, or whose stones fit no pattern, returns code 0
        ' with cqpend -1.
        Return ret ' It is already 0, so there is no need to write ret.lnk = 0
    End Function
End Class
' Link info
Public Class LinkInfo
    ''' <summary>
    ''' Shape code: 60 overline, 50 five, 42 and 41 fours, 32 and 31 threes, 22 and 21 twos, 0 none;
    ''' mVectors.Evaluate sorts lines into buckets by this value.
    ''' </summary>
    Public lnk As Integer
    Public cqp() As Byte = New Byte(3) {} ' It is guaranteed that it won't exceed 3...
    ''' <summary>
    ''' Index of the last valid cqp entry, -1 when none; entries past it carry no meaning.
    ''' </summary>
    Public cqpend As Integer = -1
End Class

Public Class mVectors
    ''' <summary>
    ''' Holds exactly 72 lines: 15 rows, 15 columns and 42 diagonals of five or more cells;
    ''' Evaluate's loop bound of 71 relies on this count.
    ''' </summary>
    Private all As New List(Of mVector)(72)
    ''' <summary>
    ''' Maps a cell index y * 15 + x to a List(Of mVector) of the two to four lines through it; the
    ''' lists share the objects in all, so an update flag set through hs is seen by Evaluate.
    ''' </summary>
    Public hs As New Hashtable(225)
    ''' <summary>
    ''' Evaluate fills this only on a -3000 or 3000 result, and it can still be empty, e.g. an
    ''' opponent live four with no own fours; entries may repeat when several conditions hold.
    ''' </summary>
    Public lnkinf As New List(Of LinkInfo)

    Sub New()
        For i As Integer = 0 To 14 ' Horizontal lines
            all.Add(GetVector(0, i, 14, i, 1, 0))
        Next i
        For i As Integer = 0 To 14 ' Vertical lines
            all.Add(GetVector(i, 0, i, 14, 0, 1))
        Next i
        ' Anti-diagonals x + y = i for i 4 to 14, walked from the x = 0 edge to the y = 0 edge;
        ' shorter diagonals cannot hold five and are left out.
        For i As Integer = 4 To 14 ' Left-bottom to right-top lines
            all.Add(GetVector(0, i, i, 0, 1, -1))
        Next i
        ' Anti-diagonals x + y = 14 + i for i 1 to 10, from the y = 14 edge to the x = 14 edge,
        ' lengths 14 down to 5.
        For i As Integer = 1 To 10 ' Right-bottom to left-top lines
            all.Add(GetVector(i, 14, 14, i, 1, -1))
        Next i
        ' Diagonals x - y = i - 14, from the y = 14 edge back to the x = 0 edge, lengths 5 to 15.
        For i As Integer = 4 To 14 ' Left-top to right-bottom lines
            all.Add(GetVector(i, 14, 0, 14 - i, -1, -1))
        Next i
        ' Diagonals x - y = 14 - i from the x = 14 edge to the y = 0 edge; the main diagonal came
        ' from the previous loop, so i starts at 13.
        For i As Integer = 13 To 4 Step -1 ' Right-top to left-bottom lines
            all.Add(GetVector(14, i, 14 - i, 0, -1, -1))
        Next i

        ' Now lets start add vectors
        Dim vl As List(Of mVector)
        ' For the cell x = i, y = j, collects each line whose ps holds its index; the key uses the
        ' same y * 15 + x formula as GetVector.
        For i As Integer = 0 To 14
            For j As Integer = 0 To 14
                vl = New List(Of mVector)
                For k As Integer = 0 To 71
                    If InLine(k, j * 15 + i) <> -1 Then
                        vl.Add(all(k))
                    End If
                Next k
                hs.Add(j * 15 + i, vl)
            Next j
        Next i
    End Sub

    ' The start vector's start point (x1, y1) will always be less than end of line
    ' So are startpoint (x2, y2) and the end of line
    ' dx and dy will never hit -1 at start point's and end of line's x and y
    Private Function GetVector(ByVal x1 As Integer, ByVal y1 As Integer,
                               ByVal x2 As Integer, ByVal y2 As Integer,
                               ByVal dx As Integer, ByVal dy As Integer) As mVector
        ' Steps from (x1, y1) by (dx, dy) until it has emitted (x2, y2), storing each cell as y *
        ' 15 + x; the end point must lie on that path for the loop to end, and starting tempx and
        ' tempy at -1 lets the first test pass. For (0, 4) to (4, 0) with step (1, -1) the cells
        ' are 60, 46, 32, 18, 4.
        Dim parr() As Byte = Nothing _
            , tempx As Integer = -1 _
            , tempy As Integer = -1

        Dim index As Integer
        Do While Not (tempx = x2 AndAlso tempy = y2)
            tempx = x1 + dx * index
            tempy = y1 + dy * index
            ReDim Preserve parr(index)
            parr(index) = tempy * 15 + tempx
            index += 1
        Loop
        Return New mVector(parr)
    End Function

    ' NOTE THAT THE INLINE WON'T CHECK X Y DIRECTIONS
    Private Function InLine(ByVal index As Integer, ByVal b As Integer) As Integer
        ' Position of cell b within the line's ps, or -1 when the line misses it; CByte holds
        ' because indices top out at 224.
        Return Array.IndexOf(all(index).ps, CByte(b))
    End Function

    Private Const ADVANCED_VALUE As Integer = 20
    ''' <summary>
    ''' Scores the position for player, which must be 0 or 1 as an index into linkInfs, against 1 -
    ''' player: ±10000 for a win or a forbidden shape, ±3000 when a four or live three forces play,
    ''' otherwise a weighted count of threes and twos. RestrictedMove names the side held to
    ''' forbidden shapes; any other value exempts both sides, and overlines then win like fives.
    ''' Lines whose flag is clear are scored from their last reading.
    ''' </summary>
    Public Function Evaluate(ByVal ucpc As mBitBoard, ByVal player As Integer, _
                             ByVal RestrictedMove As Integer) As Integer
        lnkinf.Clear()
        Dim countcanlast As Boolean
        Dim l60xp As New List(Of LinkInfo) _
            , l50xp As New List(Of LinkInfo) _
            , l42xp As New List(Of LinkInfo) _
            , l41xp As New List(Of LinkInfo) _
            , l32xp As New List(Of LinkInfo) _
            , l31xp As New List(Of LinkInfo) _
            , l22xp As New List(Of LinkInfo) _
            , l21xp As New List(Of LinkInfo)
        Dim l60op As New List(Of LinkInfo) _
            , l50op As New List(Of LinkInfo) _
            , l42op As New List(Of LinkInfo) _
            , l41op As New List(Of LinkInfo) _
            , l32op As New List(Of LinkInfo) _
            , l31op As New List(Of LinkInfo) _
            , l22op As New List(Of LinkInfo) _
            , l21op As New List(Of LinkInfo)
        ' Each line adds at most one entry per side, since each view carries a single code; code 0
        ' falls through both Select blocks.
        For i As Integer = 0 To 71
            If all(i).update Then
                all(i).Evaluate(ucpc)
                all(i).update = False
            End If
            Select Case all(i).linkInfs(player).lnk
                Case 60
                    l60xp.Add(all(i).linkInfs(player))
                Case 50
                    l50xp.Add(all(i).linkInfs(player))
                Case 42
                    l42xp.Add(all(i).linkInfs(player))
                Case 41
                    l41xp.Add(all(i).linkInfs(player))
                Case 32
                    l32xp.Add(all(i).linkInfs(player))
                Case 31
                    l31xp.Add(all(i).linkInfs(player))
                Case 22
                    l22xp.Add(all(i).linkInfs(player))
                Case 21
                    l21xp.Add(all(i).linkInfs(player))
            End Select
            Select Case all(i).linkInfs(1 - player).lnk
                Case 60
                    l60op.Add(all(i).linkInfs(1 - player))
                Case 50
                    l50op.Add(all(i).linkInfs(1 - player))
                Case 42
                    l42op.Add(all(i).linkInfs(1 - player))
                Case 41
                    l41op.Add(all(i).linkInfs(1 - player))
                Case 32
                    l32op.Add(all(i).linkInfs(1 - player))
                Case 31
                    l31op.Add(all(i).linkInfs(1 - player))
                Case 22
                    l22op.Add(all(i).linkInfs(1 - player))
                Case 21
                    l21op.Add(all(i).linkInfs(1 - player))
            End Select
        Next
        ' The opponent's five outranks anything the player holds, so it is tested before the
        ' player's own five.
        If l50op.Count > 0 Then Return -10000 ' Denied
        ' Further optimize
        If RestrictedMove <> 1 - player Then
            If l60op.Count > 0 Then Return -10000
        End If

        ' These are the forbidden shapes for a restricted player: an overline, or two or more
        ' lines holding a live three, or two or more holding a four, live or dead.
        If RestrictedMove = player Then
            If l60xp.Count > 0 AndAlso l50xp.Count = 0 Then Return -10000
            If l32xp.Count > 1 Then Return -10000
            If l42xp.Count > 1 Then Return -10000
            ' This also catches mixed fours, e.g. one live-four line plus one dead-four line sums
            ' to 2 and returns -10000.
            If l41xp.Count + l42xp.Count > 1 Then Return -10000
        End If
        If l50xp.Count > 0 Then Return 10000 ' Max value

        ' Further optimize
        If RestrictedMove <> player Then
            If l60xp.Count > 0 Then Return 10000
        End If

        ' Mirrored forbidden-shape checks: when the opponent is restricted and already stands on
        ' such a shape, the player scores the win.
        If RestrictedMove = 1 - player Then
            If l60op.Count > 0 AndAlso l50op.Count = 0 Then Return 10000
            If l32op.Count > 1 Then Return 10000
            If l42op.Count > 1 Then Return 10000
            If l41op.Count + l42op.Count > 1 Then Return 10000
        End If

        ' Opponent threats come first, and any of them gives -3000. lnkinf always gets the
        ' player's own four lines, plus the opponent's dead fours in the dead-four case, or both
        ' sides' three lines when the opponent has two or more live threes.
        If l42op.Count > 0 Then ' Quite valuable
            lnkinf.AddRange(l41xp)
            lnkinf.AddRange(l42xp)
            countcanlast = True
        End If
        If l41op.Count > 0 Then
            lnkinf.AddRange(l41op)
            lnkinf.AddRange(l41xp)
            lnkinf.AddRange(l42xp)
            countcanlast = True
        End If
        If l32op.Count > 1 Then
            lnkinf.AddRange(l32op)
            lnkinf.AddRange(l41xp)
            lnkinf.AddRange(l42xp)
            lnkinf.AddRange(l31xp)
            lnkinf.AddRange(l32xp)
            countcanlast = True
        End If
        ' Any opponent threat ends the evaluation here, before the player's own threats are looked
        ' at.
        If countcanlast Then Return -3000

        ' We should assume that x will prevent it
        If l42xp.Count > 0 Then
            lnkinf.AddRange(l41op)
            lnkinf.AddRange(l42op)
            countcanlast = True
        End If
        If l41xp.Count > 0 Then
            lnkinf.AddRange(l41xp)
            lnkinf.AddRange(l41op)
            lnkinf.AddRange(l42op)
            countcanlast = True
        End If
        ' A single live-three line is enough here, while the opponent case above needs two.
        If l32xp.Count > 0 Then ' We dont need two, it means that he can easily back
            lnkinf.AddRange(l32xp)
            lnkinf.AddRange(l41op)
            lnkinf.AddRange(l42op)
            lnkinf.AddRange(l31op)
            lnkinf.AddRange(l32op)
            countcanlast = True
        End If
        If countcanlast Then Return 3000 ' Still, make it Smaller
        ' Although we charged the player only 1 point for advanced, the same configuration
        ' will have cumulative advanced effect which cannot be ignored, hence:
        Dim xval As Integer = l31xp.Count * 10 + l22xp.Count * 30 + l21xp.Count * 3 _
            , oval As Integer = l31op.Count * 10 + l22op.Count * 30 + l21op.Count * 3
        ' Worked case: two player 22 lines and one 21 line give xval 63, one opponent 31 line
        ' gives oval 10, so the result is 63 - 10 + 20 = 73; a lone opponent live-three line adds
        ' nothing to oval.
        Return xval - oval + ADVANCED_VALUE
    End Function

End Class
