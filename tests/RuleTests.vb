Imports ClassLibraryThings

''' <summary>
''' The rules that the run rests on: the height that AxisMake picks, the table values and their
''' rounding, and the table's rows.
''' </summary>
Public Class RuleTests
    Private Shared Function Pnt(ByVal x As Double, ByVal y As Double) As Point
        Return New Point With {.ptX = x, .ptY = y}
    End Function

    <Fact>
    Public Sub AxisMakeTakesTheApexWithTheShortestHeight()
        ReDim stTriAngle(0)
        stTriAngle(0).TopPnt = Pnt(0, 0)
        stTriAngle(0).BasePntA = Pnt(2, 2)
        stTriAngle(0).BasePntB = Pnt(0, 2)

        AxisMake()

        With stTriAngle(0)
            Assert.Equal(Pnt(0, 2), .TopPnt)
            Assert.Equal(1.0, .Axis.ptX, 9)
            Assert.Equal(1.0, .Axis.ptY, 9)
            Assert.Equal(2 / 3, .Focus.ptX, 9)
            Assert.Equal(4 / 3, .Focus.ptY, 9)
            Assert.Equal(Math.Sqrt(2), .height, 9)
            Assert.Equal(Math.Sqrt(8), .BaseLng, 9)
        End With
    End Sub

    ''' <summary>
    ''' Two triangles, 12346.4 × 6789.2 and 10000.3 × 5001 mm. iDecimal 2 shows lengths with 2
    ''' places, 6 with 3, and 9 (out of range) with none; areas take iDecimal places, 0 when out
    ''' of range.
    ''' </summary>
    <Theory>
    <InlineData(1, 2, 41.93, "12.35×6.79÷2", 66.93, 33.47)>
    <InlineData(0, 6, 83.816994, Nothing, 133.826994, 66.913497)>
    <InlineData(0, 9, 84.0, Nothing, 134.0, 67.0)>
    Public Sub TableValuesAreWorkedFromTheShownLengths(ByVal iType As Integer, ByVal iDecimals As Integer, ByVal dSquar As Double, ByVal sCalcul As String, ByVal dSum As Double, ByVal dSum2 As Double)
        ReDim stTriAngle(1)
        stTriAngle(0).BaseLng = 12346.4
        stTriAngle(0).height = 6789.2
        stTriAngle(1).BaseLng = 10000.3
        stTriAngle(1).height = 5001
        iHyouType = iType
        iDecimal = iDecimals

        Using frm As New Form1
            frm.TableValueMake()
        End Using

        Assert.Equal(dSquar, stTriOutput(0).Squar)
        Assert.Equal(sCalcul, stTriOutput(0).Calcul)
        Assert.Equal(dSum, SqrSumOutPut)
        Assert.Equal(dSum2, SqrSumOutPut2)
    End Sub

    ''' <summary>
    ''' Three triangles in rows 400 high: a heading row, a row each, one total row for type 1 and
    ''' two for type 0, and a title row when sHyouName is set.
    ''' </summary>
    <Theory>
    <InlineData(1, "", 5, 3)>
    <InlineData(1, "求積表", 6, 3)>
    <InlineData(0, "", 6, 4)>
    <InlineData(0, "求積表", 7, 4)>
    Public Sub TableMakeGivesARowPerLine(ByVal iType As Integer, ByVal sTitle As String, ByVal iLastRow As Integer, ByVal iLastColumn As Integer)
        ReDim stTriAngle(2)
        iHyouType = iType
        sHyouName = sTitle
        siTxtTypeH = 300
        siTxtTypeW = 300

        TableMake(False)

        Assert.Equal(iLastRow, UBound(stTable.Rows))
        Assert.Equal(iLastColumn, UBound(stTable.Columns))
        Assert.Equal(-400.0 * iLastRow, stTable.Rows(iLastRow).StPoint.ptY, 3)
        ' 最初の三角形は見出しの下、表題があればさらに 1 行下
        Assert.Equal(-760.0 - If(sTitle = "", 0, 400), stTable.CntnsPst(0, 0).ptY, 3)
    End Sub
End Class
