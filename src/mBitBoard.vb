''' <summary>
''' The 15 x 15 board held as bits, one set per side: side 0 is X and side 1 is O. A point is
''' y * 15 + x, from 0 to 224.
''' </summary>
Public Class mBitBoard
    Private bits() As BitArray = {New BitArray(225), New BitArray(225)}

    ''' <summary>
    ''' Returns the side whose stone stands on point p, or -1 where it is empty.
    ''' </summary>
    Public Function [Get](ByVal p As Integer) As Integer
        If bits(0)(p) Then Return 0
        If bits(1)(p) Then Return 1
        Return -1
    End Function

    ''' <summary>
    ''' Puts a stone of side (0 or 1) on point p.
    ''' </summary>
    Public Sub Place(ByVal side As Integer, ByVal p As Integer)
        bits(side)(p) = True
    End Sub
End Class
