''' <summary>
''' Scores a board: BOARD PLAYER RESTRICTED. BOARD is a text file of 15 lines of 15 characters,
''' x, o or . for empty, row 0 first. It prints the score and the points that lnkinf holds as x,y.
''' </summary>
Public Module Program
    Sub Main(ByVal args() As String)
        Dim board As New mBitBoard, vectors As New mVectors
        Place(IO.File.ReadAllLines(args(0)), board, vectors)
        Console.WriteLine("score: " & vectors.Evaluate(board, CInt(args(1)), CInt(args(2))))
        Console.WriteLine("points: " & Points(vectors))
    End Sub

    ''' <summary>
    ''' Puts the stones of rows (x, o or . for empty, row 0 first) on board and flags every line
    ''' through each one, as mVectors.Evaluate asks of its callers.
    ''' </summary>
    Public Sub Place(ByVal rows() As String, ByVal board As mBitBoard, ByVal vectors As mVectors)
        For y As Integer = 0 To rows.Length - 1
            For x As Integer = 0 To rows(y).Length - 1
                Dim side As Integer = "xo".IndexOf(rows(y)(x))
                If side <> -1 Then
                    board.Place(side, y * 15 + x)
                    For Each v As mVector In vectors.hs(y * 15 + x)
                        v.update = True
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The points of every lnkinf entry as x,y, separated by spaces.
    ''' </summary>
    Public Function Points(ByVal vectors As mVectors) As String
        Dim ret As New List(Of String)
        For Each inf As LinkInfo In vectors.lnkinf
            For i As Integer = 0 To inf.cqpend
                ret.Add(inf.cqp(i) Mod 15 & "," & inf.cqp(i) \ 15)
            Next
        Next
        Return String.Join(" ", ret)
    End Function
End Module
