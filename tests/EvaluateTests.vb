''' <summary>
''' Checks mVectors.Evaluate on small boards drawn as rows of x, o and dots, using the example's
''' Place so each line through a stone is flagged before scoring. The asserts show that a third
''' argument of 0, unlike -1, makes overlines, double threes and double fours score -10000 for side
''' 0. Points then lists the lnkinf points left after scoring.
''' </summary>
Public Class EvaluateTests
    ''' <summary>
    ''' xUnit makes a new instance for each Fact, so every test starts empty; tests needing a fresh
    ''' board replace both fields together.
    ''' </summary>
    Private board As New mBitBoard, vectors As New mVectors

    ' Places and flags as the example does
    Private Sub Place(ByVal ParamArray rows() As String)
        Program.Place(rows, board, vectors)
    End Sub

    <Fact>
    Public Sub FiveWinsForItsSide()
        Place("xxxxx")
        Assert.Equal(10000, vectors.Evaluate(board, 0, -1))
        Assert.Equal(-10000, vectors.Evaluate(board, 1, -1))
    End Sub

    <Fact>
    Public Sub OverlineWinsUnlessRestricted()
        Place("xxxxxx")
        Assert.Equal(10000, vectors.Evaluate(board, 0, -1))
        Assert.Equal(-10000, vectors.Evaluate(board, 1, -1))
        Assert.Equal(-10000, vectors.Evaluate(board, 0, 0))
        Assert.Equal(10000, vectors.Evaluate(board, 1, 0))
        ' A five on another line keeps the restricted side's move legal
        Place("", "", "xxxxx")
        Assert.Equal(10000, vectors.Evaluate(board, 0, 0))
    End Sub

    <Fact>
    Public Sub DoubleThreeAndDoubleFourAreForbidden()
        Place("", ".....x", "....xxx", ".....x")
        Assert.Equal(-10000, vectors.Evaluate(board, 0, 0))
        Assert.Equal(10000, vectors.Evaluate(board, 1, 0))
        Assert.Equal(3000, vectors.Evaluate(board, 0, -1))
        board = New mBitBoard : vectors = New mVectors
        Place("xxxx", "x", "x", "x")
        Assert.Equal(-10000, vectors.Evaluate(board, 0, 0))
        Assert.Equal(10000, vectors.Evaluate(board, 1, 0))
        ' A live four with a dead four is a double four too
        board = New mBitBoard : vectors = New mVectors
        Place(".xxxx", ".x", ".x", ".x")
        Assert.Equal(-10000, vectors.Evaluate(board, 0, 0))
        Assert.Equal(10000, vectors.Evaluate(board, 1, 0))
    End Sub

    <Fact>
    Public Sub OpponentDeadFourMustBeBlocked()
        Place("xxxx")
        Assert.Equal(-3000, vectors.Evaluate(board, 1, -1))
        ' The four sits at x 0 to 3 against the left edge, so x 4 of row 0 is the only point
        ' listed.
        Assert.Equal("4,0", Points(vectors))
    End Sub

    <Fact>
    Public Sub OwnLiveThreeThreatens()
        Place("..xxx")
        Assert.Equal(3000, vectors.Evaluate(board, 0, -1))
        ' The three covers x 2 to 4, and the points are the two beside it on each side.
        Assert.Equal("0,0 1,0 5,0 6,0", Points(vectors))
    End Sub

    <Fact>
    Public Sub OtherwiseShapesAreCounted()
        ' X has a live two (30), O a dead three (10)
        Place("..xx", "ooo")
        Assert.Equal(40, vectors.Evaluate(board, 0, -1))
        Assert.Equal(0, vectors.Evaluate(board, 1, -1))
        Assert.Empty(vectors.lnkinf)
    End Sub

    <Fact>
    Public Sub LineGivesEachSideItsShapeAndPoints()
        ' Points 45 to 59 form row 3, so O holds x 0 to 3, X holds x 5 and 6, and both sides list
        ' 49, the empty x 4 between them.
        Dim line As New mVector(Enumerable.Range(45, 15).Select(Function(p) CByte(p)).ToArray())
        For Each x As Integer In {0, 1, 2, 3}
            board.Place(1, 45 + x)
        Next
        board.Place(0, 50) : board.Place(0, 51)
        line.Evaluate(board)
        ' X's live two is ml22a, whose window ends at offset 8
        Assert.Equal(22, line.linkInfs(0).lnk)
        Assert.Equal(New Byte() {49, 52, 53}, line.linkInfs(0).cqp.Take(line.linkInfs(0).cqpend + 1).ToArray())
        Assert.Equal(41, line.linkInfs(1).lnk)
        Assert.Equal(New Byte() {49}, line.linkInfs(1).cqp.Take(line.linkInfs(1).cqpend + 1).ToArray())
    End Sub

    <Fact>
    Public Sub OnlyFlaggedLinesAreReread()
        Place("xxxx")
        Assert.Equal(3000, vectors.Evaluate(board, 0, -1))
        ' Placing on the board directly flags no line, so Evaluate still returns 3000 until Place
        ' flags point 4.
        board.Place(0, 4)
        Assert.Equal(3000, vectors.Evaluate(board, 0, -1))
        Place("....x")
        Assert.Equal(10000, vectors.Evaluate(board, 0, -1))
    End Sub

    <Fact>
    Public Sub BitmapResourcesLoad()
        Assert.IsType(Of Drawing.Bitmap)(Global.清月连珠0._4.My.Resources._2064)
        Assert.IsType(Of Drawing.Bitmap)(Global.清月连珠0._4.My.Resources._7041)
    End Sub
End Class
