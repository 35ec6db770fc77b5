Imports ClassLibraryThings

Public Class Calculation2DTests
    ''' <summary>The triangle (0, 0), (10, 0), (0, 10), stored as SansyaCalc stores it.</summary>
    <Theory>
    <InlineData(2, 2, True)>
    <InlineData(6, 6, False)>
    <InlineData(5, 5, True)>
    <InlineData(-2, 5, False)>
    Public Sub JdgPntInPoly2TellsInsideOutsideAndOnAnEdge(ByVal x As Double, ByVal y As Double, ByVal bInside As Boolean)
        Dim myCal As New Calculation2D
        ' LineBoundary(2) sizes the shared arrays for three edges, so it must come first. (5, 5)
        ' lies on the edge x + y = 10, so LineSegDst gives 0 and the point counts as inside.
        Calculation2D.LineBoundary(2)
        myCal.BoundX1(0) = 0 : myCal.BoundY1(0) = 0 : myCal.BoundX2(0) = 10 : myCal.BoundY2(0) = 0
        myCal.BoundX1(1) = 10 : myCal.BoundY1(1) = 0 : myCal.BoundX2(1) = 0 : myCal.BoundY2(1) = 10
        myCal.BoundX1(2) = 0 : myCal.BoundY1(2) = 10 : myCal.BoundX2(2) = 0 : myCal.BoundY2(2) = 0

        Assert.Equal(bInside, myCal.JdgPntInPoly2(x, y))
    End Sub

    ''' <summary>The segment (0, 0)-(10, 0): a foot inside it, and beyond each end.</summary>
    <Theory>
    <InlineData(4, 3, 3)>
    <InlineData(-3, 4, 5)>
    <InlineData(13, -4, 5)>
    Public Sub LineSegDstMeasuresToTheSegment(ByVal x As Double, ByVal y As Double, ByVal dDistance As Double)
        ' (4, 3) has its foot at (4, 0), distance 3. (-3, 4) is measured to (0, 0) and (13, -4) to
        ' (10, 0), each 5 by 3-4-5. Nine decimal places are compared.
        Assert.Equal(dDistance, New Calculation2D().LineSegDst(x, y, 0, 0, 10, 0), 9)
    End Sub
End Class
