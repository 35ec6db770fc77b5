''' <summary>
''' Plane geometry on a closed figure given as edges. The edge arrays are shared, so that
''' Calculation2D.LineBoundary and any instance reach the same figure.
''' </summary>
Public Class Calculation2D
    ' Edge i runs from (BoundX1(i), BoundY1(i)) to (BoundX2(i), BoundY2(i)).
    Public Shared BoundX1() As Double
    Public Shared BoundY1() As Double
    Public Shared BoundX2() As Double
    Public Shared BoundY2() As Double

    ''' <summary>
    ''' Sizes the edge arrays to hold edges 0 to num.
    ''' </summary>
    Public Shared Sub LineBoundary(ByVal num As Integer)
        ReDim BoundX1(num)
        ReDim BoundY1(num)
        ReDim BoundX2(num)
        ReDim BoundY2(num)
    End Sub

    ''' <summary>
    ''' Tells whether (x, y) lies inside the closed figure that the edges make. A point on an edge
    ''' counts as inside.
    ''' </summary>
    Public Function JdgPntInPoly2(ByVal x As Double, ByVal y As Double) As Boolean
        Dim idx As Integer
        Dim bInside As Boolean = False
        For idx = 0 To UBound(BoundX1)
            If LineSegDst(x, y, BoundX1(idx), BoundY1(idx), BoundX2(idx), BoundY2(idx)) < 0.000001 Then
                Return True
            End If
            '水平な半直線が辺と交差するたびに内外を反転
            If (BoundY1(idx) > y) <> (BoundY2(idx) > y) Then
                If x < BoundX1(idx) + (y - BoundY1(idx)) * (BoundX2(idx) - BoundX1(idx)) / (BoundY2(idx) - BoundY1(idx)) Then
                    bInside = Not bInside
                End If
            End If
        Next idx
        Return bInside
    End Function

    ''' <summary>
    ''' Distance from the point (x1, y1) to the segment (x2, y2)-(x3, y3). Where the foot of the
    ''' perpendicular falls beyond an end, the distance to that end is given.
    ''' </summary>
    Public Function LineSegDst(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double) As Double
        Dim dx As Double = x3 - x2
        Dim dy As Double = y3 - y2
        Dim t As Double = 0
        If dx <> 0 Or dy <> 0 Then
            t = Math.Max(0, Math.Min(1, ((x1 - x2) * dx + (y1 - y2) * dy) / (dx ^ 2 + dy ^ 2)))
        End If
        Return Math.Sqrt((x1 - x2 - t * dx) ^ 2 + (y1 - y2 - t * dy) ^ 2)
    End Function
End Class
