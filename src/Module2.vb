' Splits a polygon in the shared array stStrtPoly into triangles and prepares their drawing data.
' SansyaMain drives the split: it saves the vertex coordinates to sFilePathD2, then asks
' SansyaCalc for one cuttable corner at a time, stores each triangle in the shared stTriAngle
' array and removes that corner. AreaCal's areas are used both to accept a corner and to check the
' finished set against the polygon's total. RndmAry supplies the shuffled corner order for the
' random mode. AxisMake reorders each stored triangle and records its height data, and TableMake
' sizes stTable from UBound(stTriAngle), so it depends on stTriAngle having its final length.
Imports System.IO
Imports ClassLibraryThings

Module Module2
    ''' <summary>
    ''' Shoelace area: each vertex adds its x times (next y minus previous y), and the absolute
    ''' half-sum is returned, so vertex orientation does not matter. For the unit square
    ''' (0,0),(1,0),(1,1),(0,1) the terms are 0,1,1,0, which sum to 2, giving area 1. An empty array
    ''' gives 0, two points give 0, and a single point fails on PolyLine(1).
    ''' </summary>
    Public Function AreaCal(ByVal PolyLine() As Point) As Double
        Dim baseX, baseTopY, baseBtmY As Double
        Dim dblCal As Double = 0
        Dim ia As Integer = UBound(PolyLine)
        ' The first and last vertices take their missing neighbour from the other end of the
        ' array, which closes the polygon without a repeated point.
        For idx As Integer = 0 To ia
            '多角形の面積算出
            If idx = 0 Then
                baseX = PolyLine(idx).ptX
                baseTopY = PolyLine(ia).ptY
                baseBtmY = PolyLine(idx + 1).ptY
            ElseIf idx < ia Then
                baseX = PolyLine(idx).ptX
                baseTopY = PolyLine(idx - 1).ptY
                baseBtmY = PolyLine(idx + 1).ptY
            Else
                baseX = PolyLine(ia).ptX
                baseTopY = PolyLine(ia - 1).ptY
                baseBtmY = PolyLine(0).ptY
            End If
            dblCal += baseX * (baseBtmY - baseTopY)
        Next idx
        AreaCal = Math.Abs(dblCal / 2)
    End Function
    ''' <summary>
    ''' Returns the numbers 0 to num in random order. The array is filled in order, then a
    ''' Fisher–Yates shuffle swaps each position, from the end down, with a random position at or
    ''' before it. num = 3 gives four values such as {2,0,3,1}, and num = -1 gives an empty array. A
    ''' new Random is created on every call.
    ''' </summary>
    Public Function RndmAry(ByVal num As Integer) As Integer()
        Dim idx, idx2, itmp As Integer
        Dim aryRndm(num), val1 As Integer
        Dim Rndm = New Random()
        For idx = 0 To num
            ''整数値を配列へセット
            aryRndm(idx) = idx
        Next idx

        idx2 = aryRndm.Length
        While (idx2 > 1)
            idx2 = idx2 - 1
            ' The upper bound of Next is exclusive, so itmp ranges from 0 to idx2 and an element
            ' may stay where it is; this keeps every order equally likely.
            itmp = Rndm.Next(idx2 + 1)
            val1 = aryRndm(itmp)
            aryRndm(itmp) = aryRndm(idx2)
            aryRndm(idx2) = val1
        End While
        Return aryRndm
    End Function
    ''' <summary>
    ''' Looks for one corner of stStrtPoly that can be cut off as a triangle. On success it writes
    ''' that triangle to stTriAngle(m), with the corner as TopPnt and its previous and next vertices
    ''' as BasePntA and BasePntB. TtlSubSqr must be the area of this same polygon. RndmMode 0 picks
    ''' corners by the iKaisekiMode rule and RndmMode 1 by a shuffled order. The polygon needs at
    ''' least three vertices, since the neighbour lookups read index 1 or vertC - 1.
    ''' </summary>
    Public Sub SansyaCalc(ByVal stStrtPoly As Point(), ByRef flg As Integer, ByRef MaxNum As Integer, ByVal m As Integer, ByVal TtlSubSqr As Double, ByVal RndmMode As Integer)
        Dim idx, idx2, idx3, vertC, num, cnt As Integer
        Dim baseX1, baseY1, baseX2, baseY2, baseX3, baseY3, MinDble, MaxDble As Double
        Dim RestSqr As Double
        Dim baseC1 As Double
        Dim lstTried As List(Of Integer) = New List(Of Integer)
        Dim stPoly As Point()
        Dim stTrgl As Point()
        Dim RndmAryD As Integer()
        Dim dblKeisan As Double
        Dim idxKaisu As Integer

        'preshapeの頂点数を取得(0開始)
        vertC = UBound(stStrtPoly)
        ' Three-point buffer, reused to hold each candidate's triangle for its area.
        ReDim stTrgl(2)
        flg = 1

        idxKaisu = 0
        lstTried.Clear()
        ReDim RndmAryD(0)
        ' In random mode the order is one permutation of 0..vertC, drawn once per call. Each pass
        ' takes the permutation's first untried entry, so across the passes every corner is tried
        ' once.
        If RndmMode = 1 Then
            If vertC > -1 Then
                '配列を0からnへ初期化
                ReDim RndmAryD(vertC)
                num = 0
                For Each idx3 In RndmAry(vertC)
                    RndmAryD(num) = idx3
                    num += 1
                Next idx3
            End If
        End If

        ' Each pass tries one vertex not yet in lstTried, so at most vertC + 1 passes are made.
        ' On return flg is 0 only if a triangle was stored in stTriAngle(m), and MaxNum then holds
        ' its apex index.
        Do Until flg = 0 Or idxKaisu > vertC
            ' Cleared at the start of each pass; every rejection path below sets it back to 1.
            flg = 0
            If RndmMode = 0 Then
                '昇順でフラグ指定
                MaxDble = 0
                ' These start values mean a corner replaces MaxNum only if its distance is above 0
                ' (modes 0 and 1) or below 1000000 (mode 2). Otherwise MaxNum keeps the value it
                ' already held.
                MinDble = 1000000
                ' Among untried corners, iKaisekiMode 0 takes the one farthest from the origin, 1
                ' the one whose outgoing edge to the next vertex is longest, and 2 the one whose
                ' outgoing edge is shortest. Strict comparisons keep the lowest index on ties, and
                ' the last corner's edge wraps to vertex 0.
                For idx = 0 To vertC
                    If Not lstTried.Contains(idx) Then
                        If idx <> vertC Then
                            baseX1 = stStrtPoly(idx).ptX
                            baseY1 = stStrtPoly(idx).ptY
                            baseX2 = stStrtPoly(idx + 1).ptX
                            baseY2 = stStrtPoly(idx + 1).ptY
                        Else
                            baseX1 = stStrtPoly(vertC).ptX
                            baseY1 = stStrtPoly(vertC).ptY
                            baseX2 = stStrtPoly(0).ptX
                            baseY2 = stStrtPoly(0).ptY
                        End If
                        '頂角選択の方法により場合分け数値で指定
                        If iKaisekiMode = 0 Then
                            dblKeisan = Math.Sqrt(baseX1 ^ 2 + baseY1 ^ 2)
                            If MaxDble < dblKeisan Then
                                MaxDble = dblKeisan
                                MaxNum = idx
                            End If
                        ElseIf iKaisekiMode = 1 Then
                            dblKeisan = Math.Sqrt((baseX2 - baseX1) ^ 2 + (baseY2 - baseY1) ^ 2)
                            If MaxDble < dblKeisan Then
                                MaxDble = dblKeisan
                                MaxNum = idx
                            End If
                        ElseIf iKaisekiMode = 2 Then
                            dblKeisan = Math.Sqrt((baseX2 - baseX1) ^ 2 + (baseY2 - baseY1) ^ 2)
                            If MinDble > dblKeisan Then
                                MinDble = dblKeisan
                                MaxNum = idx
                            End If
                        End If
                    End If
                Next idx
            ElseIf RndmMode = 1 Then
                For Each num In RndmAryD
                    If Not (lstTried.Contains(num)) Then
                        MaxNum = num
                        Exit For
                    End If
                Next num
            End If

            ' Recorded before the test, so a rejected corner is not offered again within this
            ' call.
            lstTried.Add(MaxNum)
            '最隅は点配列位置の配列をから削除
            idx2 = 0
            ' The polygon without the candidate: one slot is allocated per vertex, then the array
            ' is trimmed to vertC slots, one vertex fewer. A pentagon (vertC = 4) leaves four
            ' points.
            ReDim stPoly(vertC)
            For idx = 0 To vertC
                If idx <> MaxNum Then
                    stPoly(idx2) = stStrtPoly(idx)
                    idx2 += 1
                End If
            Next idx
            ReDim Preserve stPoly(idx2 - 1)
            RestSqr = Math.Abs(AreaCal(stPoly))

            ' The three branches differ only in how the neighbours wrap. Corner 0 uses vertC as
            ' its previous vertex, corner vertC uses 0 as its next vertex, and the others use
            ' MaxNum - 1 and MaxNum + 1.
            If MaxNum = 0 Then
                '低角(inf)の場合
                baseX1 = stStrtPoly(vertC).ptX
                baseY1 = stStrtPoly(vertC).ptY
                baseX2 = stStrtPoly(0).ptX
                baseY2 = stStrtPoly(0).ptY
                baseX3 = stStrtPoly(1).ptX
                baseY3 = stStrtPoly(1).ptY
                stTrgl(0).ptX = baseX1
                stTrgl(0).ptY = baseY1
                stTrgl(1).ptX = baseX2
                stTrgl(1).ptY = baseY2
                stTrgl(2).ptX = baseX3
                stTrgl(2).ptY = baseY3

                baseC1 = AreaCal(stTrgl)
                ' Acceptance by area: cutting a convex corner leaves the total minus the triangle,
                ' while cutting a reflex corner leaves the total plus the triangle. The 0.1
                ' tolerance therefore rejects reflex corners unless their triangle is nearly flat.
                ' Cutting (1,1) from the unit square leaves 0.5 with a triangle of 0.5, and 1 -
                ' 0.5 = 0.5 is accepted.
                If Math.Abs(RestSqr - (TtlSubSqr - baseC1)) < 0.1 Then
                    ' The triangle's three edges go into MyCal's Bound arrays. Every vertex other
                    ' than the triangle's own three is then passed to MyCal.JdgPntInPoly2, and the
                    ' first True result rejects the corner.
                    Calculation2D.LineBoundary(2)
                    MyCal.BoundX1(0) = baseX1
                    MyCal.BoundY1(0) = baseY1
                    MyCal.BoundX2(0) = baseX2
                    MyCal.BoundY2(0) = baseY2
                    MyCal.BoundX1(1) = baseX2
                    MyCal.BoundY1(1) = baseY2
                    MyCal.BoundX2(1) = baseX3
                    MyCal.BoundY2(1) = baseY3
                    MyCal.BoundX1(2) = baseX3
                    MyCal.BoundY1(2) = baseY3
                    MyCal.BoundX2(2) = baseX1
                    MyCal.BoundY2(2) = baseY1
                    cnt = 0
                    For idx = 0 To vertC
                        If Not (idx = 0 Or idx = vertC Or idx = 1) Then
                            baseX1 = stStrtPoly(idx).ptX
                            baseY1 = stStrtPoly(idx).ptY
                            If MyCal.JdgPntInPoly2(baseX1, baseY1) Then
                                cnt = 1
                                Exit For
                            End If
                        End If
                    Next idx
                    If cnt = 1 Then
                        flg = 1
                    Else
                        stTriAngle(m).TopPnt = stStrtPoly(0)
                        stTriAngle(m).BasePntA = stStrtPoly(vertC)
                        stTriAngle(m).BasePntB = stStrtPoly(1)
                    End If
                Else
                    flg = 1
                End If
            ElseIf MaxNum = vertC Then
                baseX1 = stStrtPoly(vertC - 1).ptX
                baseY1 = stStrtPoly(vertC - 1).ptY
                baseX2 = stStrtPoly(vertC).ptX
                baseY2 = stStrtPoly(vertC).ptY
                baseX3 = stStrtPoly(0).ptX
                baseY3 = stStrtPoly(0).ptY
                stTrgl(0).ptX = baseX1
                stTrgl(0).ptY = baseY1
                stTrgl(1).ptX = baseX2
                stTrgl(1).ptY = baseY2
                stTrgl(2).ptX = baseX3
                stTrgl(2).ptY = baseY3
                baseC1 = AreaCal(stTrgl)
                If Math.Abs(RestSqr - (TtlSubSqr - baseC1)) < 0.1 Then
                    Calculation2D.LineBoundary(2)
                    MyCal.BoundX1(0) = baseX1
                    MyCal.BoundY1(0) = baseY1
                    MyCal.BoundX2(0) = baseX2
                    MyCal.BoundY2(0) = baseY2
                    MyCal.BoundX1(1) = baseX2
                    MyCal.BoundY1(1) = baseY2
                    MyCal.BoundX2(1) = baseX3
                    MyCal.BoundY2(1) = baseY3
                    MyCal.BoundX1(2) = baseX3
                    MyCal.BoundY1(2) = baseY3
                    MyCal.BoundX2(2) = baseX1
                    MyCal.BoundY2(2) = baseY1
                    cnt = 0
                    For idx = 0 To vertC
                        If Not (idx = vertC - 1 Or idx = vertC Or idx = 0) Then
                            baseX1 = stStrtPoly(idx).ptX
                            baseY1 = stStrtPoly(idx).ptY
                            If MyCal.JdgPntInPoly2(baseX1, baseY1) Then
                                cnt = 1
                                Exit For
                            End If
                        End If
                    Next idx
                    If cnt = 1 Then
                        flg = 1
                    Else
                        stTriAngle(m).TopPnt = stStrtPoly(vertC)
                        stTriAngle(m).BasePntA = stStrtPoly(vertC - 1)
                        stTriAngle(m).BasePntB = stStrtPoly(0)
                    End If
                Else
                    flg = 1
                End If
            Else
                ' Interior corner: the neighbours are MaxNum - 1 and MaxNum + 1, so no wrap is
                ' needed.
                baseX1 = stStrtPoly(MaxNum - 1).ptX
                baseY1 = stStrtPoly(MaxNum - 1).ptY
                baseX2 = stStrtPoly(MaxNum).ptX
                baseY2 = stStrtPoly(MaxNum).ptY
                baseX3 = stStrtPoly(MaxNum + 1).ptX
                baseY3 = stStrtPoly(MaxNum + 1).ptY
                stTrgl(0).ptX = baseX1
                stTrgl(0).ptY = baseY1
                stTrgl(1).ptX = baseX2
                stTrgl(1).ptY = baseY2
                stTrgl(2).ptX = baseX3
                stTrgl(2).ptY = baseY3
                baseC1 = AreaCal(stTrgl)
                If Math.Abs(RestSqr - (TtlSubSqr - baseC1)) < 0.1 Then
                    Calculation2D.LineBoundary(2)
                    MyCal.BoundX1(0) = baseX1
                    MyCal.BoundY1(0) = baseY1
                    MyCal.BoundX2(0) = baseX2
                    MyCal.BoundY2(0) = baseY2
                    MyCal.BoundX1(1) = baseX2
                    MyCal.BoundY1(1) = baseY2
                    MyCal.BoundX2(1) = baseX3
                    MyCal.BoundY2(1) = baseY3
                    MyCal.BoundX1(2) = baseX3
                    MyCal.BoundY1(2) = baseY3
                    MyCal.BoundX2(2) = baseX1
                    MyCal.BoundY2(2) = baseY1
                    cnt = 0
                    For idx = 0 To vertC
                        If Not (idx = MaxNum - 1 Or idx = MaxNum Or idx = MaxNum + 1) Then
                            baseX1 = stStrtPoly(idx).ptX
                            baseY1 = stStrtPoly(idx).ptY
                            If MyCal.JdgPntInPoly2(baseX1, baseY1) Then
                                cnt = 1
                                Exit For
                            End If
                        End If
                    Next idx
                    If cnt = 1 Then
                        flg = 1
                    Else
                        stTriAngle(m).TopPnt = stStrtPoly(MaxNum)
                        stTriAngle(m).BasePntA = stStrtPoly(MaxNum - 1)
                        stTriAngle(m).BasePntB = stStrtPoly(MaxNum + 1)
                    End If
                Else
                    flg = 1
                End If
            End If
            idxKaisu += 1
        Loop
    End Sub
    ''' <summary>
    ''' Triangulates stStrtPoly into the shared stTriAngle array, where n vertices give n - 2 slots.
    ''' iKaisekiMode 0 to 2 cut corners by a fixed rule directly from stStrtPoly, which shrinks as
    ''' it goes. Mode 3 works on copies and retries with random orders. Every path ends with a check
    ''' that the triangle areas add up to TtlSqr within 1.
    ''' </summary>
    Public Sub SansyaMain()
        Dim idx, idx2, idx3, vertC, MinDst, LineNum, rstgetu As Integer
        Dim baseX1, baseY1, baseX2, baseY2, baseX3, baseY3, baseC1, rst1, SubSqr As Double
        Dim basePolyLine() As Point, stPolyLine() As Point
        Dim BasePoints(2) As Point
        Dim dti1 As Double
        Dim flgTriangle As Integer
        Dim idxTry, iSikii As Integer

        IO.File.WriteAllText(sFilePathD2, String.Empty)
        vertC = UBound(stStrtPoly)
        ReDim sArrayD2(vertC * 2 + 1)
        For idx = 0 To vertC
            sArrayD2(idx * 2) = stStrtPoly(idx).ptX
            sArrayD2(idx * 2 + 1) = stStrtPoly(idx).ptY
        Next idx
        ' Written with the system's default ANSI encoding.
        IO.File.WriteAllLines(sFilePathD2, sArrayD2, System.Text.Encoding.Default)

        '元図形の面積
        TtlSqr = AreaCal(stStrtPoly)

        vertC = UBound(stStrtPoly)
        ' Four or more vertices need cutting. LineNum = vertC - 2 is the last triangle index, so a
        ' hexagon (vertC = 5) gets slots 0 to 3.
        If vertC > 2 Then
            LineNum = vertC - 2
            ReDim stTriAngle(LineNum)
            '目標面積と算出面積の差が1の絶対値以下
            If iKaisekiMode = 0 Or iKaisekiMode = 1 Or iKaisekiMode = 2 Then
                For idx = 0 To LineNum
                    ' The area and vertex count are re-read on each pass because the polygon
                    ' shrinks, and SansyaCalc needs TtlSubSqr to match the polygon it receives.
                    SubSqr = AreaCal(stStrtPoly)
                    vertC = UBound(stStrtPoly)
                    rst1 = 1
                    If vertC > 2 Then
                        SansyaCalc(stStrtPoly, rst1, rstgetu, idx, SubSqr, 0)
                        ' The accepted corner rstgetu is removed from stStrtPoly, so the next pass
                        ' works with one vertex fewer. When no corner passes, nothing is removed
                        ' and slot idx keeps whatever it held.
                        If rst1 = 0 Then
                            ReDim basePolyLine(vertC - 1)
                            idx2 = 0
                            For idx3 = 0 To vertC
                                If idx3 <> rstgetu Then
                                    basePolyLine(idx2) = stStrtPoly(idx3)
                                    idx2 += 1
                                End If
                            Next idx3
                            ReDim Preserve basePolyLine(idx2 - 1)
                            stStrtPoly = basePolyLine
                            baseX1 = stTriAngle(idx).TopPnt.ptX
                            baseY1 = stTriAngle(idx).TopPnt.ptY
                            baseX2 = stTriAngle(idx).BasePntA.ptX
                            baseY2 = stTriAngle(idx).BasePntA.ptY
                            baseX3 = stTriAngle(idx).BasePntB.ptX
                            baseY3 = stTriAngle(idx).BasePntB.ptY
                            ' MyCal.LineSegDst gets the apex and both base points. When its result
                            ' is under 0.0001 the triangle is treated as flat, and stepping idx
                            ' back makes the next pass overwrite this slot. A corner lying on a
                            ' straight edge is thus removed without using up a triangle slot.
                            dti1 = MyCal.LineSegDst(baseX1, baseY1, baseX2, baseY2, baseX3, baseY3)
                            If Math.Abs(dti1) < 0.0001 Then
                                idx -= 1
                            End If
                        End If
                    Else
                        ' Three vertices remain, and they form the final triangle directly. The
                        ' loop ends here, so later slots stay unfilled when flat corners were
                        ' dropped above.
                        stTriAngle(idx).TopPnt = stStrtPoly(0)
                        stTriAngle(idx).BasePntA = stStrtPoly(1)
                        stTriAngle(idx).BasePntB = stStrtPoly(2)
                        Exit For
                    End If
                Next idx
            ElseIf iKaisekiMode = 3 Then
                ' Random search of up to 200 tries. Each try triangulates a copy of stStrtPoly in
                ' random corner order. A try is accepted only if its smallest non-flat LineSegDst
                ' value exceeds iSikii and its triangle areas add up to TtlSqr within 1.
                iSikii = 1000
                idxTry = 0
                flgTriangle = -1
                Do While flgTriangle = -1 And idxTry < 200
                    '試行回数に応じて許容値を下げる
                    If idxTry > 190 Then
                        iSikii = 1
                    ElseIf idxTry > 180 Then
                        iSikii = 50
                    ElseIf idxTry > 170 Then
                        iSikii = 100
                    ElseIf idxTry > 150 Then
                        iSikii = 200
                    ElseIf idxTry > 130 Then
                        iSikii = 300
                    ElseIf idxTry > 100 Then
                        iSikii = 400
                    ElseIf idxTry > 80 Then
                        iSikii = 600
                    ElseIf idxTry > 50 Then
                        iSikii = 800
                    End If

                    vertC = UBound(stStrtPoly)
                    ' Each try starts from a copy, so stStrtPoly is left unchanged in this mode, and
                    ' from empty triangles: a try that cuts off a vertex lying on a straight edge
                    ' fills one slot fewer, and must not keep an earlier try's triangle there.
                    ReDim stTriAngle(LineNum)
                    ReDim stPolyLine(vertC)
                    If vertC > 2 Then
                        For idx = 0 To vertC
                            baseX1 = stStrtPoly(idx).ptX
                            baseY1 = stStrtPoly(idx).ptY
                            stPolyLine(idx).ptX = baseX1
                            stPolyLine(idx).ptY = baseY1
                        Next idx
                    End If
                    ' Smallest distance seen in this try; it starts high so that the first
                    ' non-flat cut replaces it.
                    MinDst = 1000000
                    For idx2 = 0 To LineNum
                        '本算出
                        SubSqr = AreaCal(stPolyLine)
                        ' stPolyLine loses a vertex with each cut, so its count and area are
                        ' re-read on every pass.
                        vertC = UBound(stPolyLine)
                        rst1 = 1
                        If vertC > 2 Then
                            ' SansyaCalc is called again only while rst1 stays 1, so calls stop as
                            ' soon as a corner is accepted, after at most 21 calls.
                            For idx3 = 0 To 20
                                If rst1 = 1 Then
                                    SansyaCalc(stPolyLine, rst1, rstgetu, idx2, SubSqr, 1)
                                End If
                            Next idx3
                            ' Same removal as in the fixed-rule loop, applied to the working copy
                            ' instead of stStrtPoly.
                            If rst1 = 0 Then
                                ReDim basePolyLine(vertC - 1)
                                idx = 0
                                For idx3 = 0 To vertC
                                    If idx3 <> rstgetu Then
                                        basePolyLine(idx) = stPolyLine(idx3)
                                        idx += 1
                                    End If
                                Next idx3
                                ReDim Preserve basePolyLine(idx - 1)
                                stPolyLine = basePolyLine
                                baseX1 = stTriAngle(idx2).TopPnt.ptX
                                baseY1 = stTriAngle(idx2).TopPnt.ptY
                                baseX2 = stTriAngle(idx2).BasePntA.ptX
                                baseY2 = stTriAngle(idx2).BasePntA.ptY
                                baseX3 = stTriAngle(idx2).BasePntB.ptX
                                baseY3 = stTriAngle(idx2).BasePntB.ptY
                                dti1 = MyCal.LineSegDst(baseX1, baseY1, baseX2, baseY2, baseX3, baseY3)

                                ' A flat cut steps idx2 back so its slot is reused. Only non-flat
                                ' cuts can lower MinDst.
                                If Math.Abs(dti1) < 0.0001 Then
                                    idx2 -= 1
                                Else
                                    '最も短い長さを記録
                                    If MinDst > dti1 Then
                                        ' MinDst is an Integer, so the kept minimum is dti1
                                        ' rounded to a whole number.
                                        MinDst = dti1
                                    End If
                                End If
                            End If
                        Else
                            stTriAngle(idx2).TopPnt = stPolyLine(0)
                            stTriAngle(idx2).BasePntA = stPolyLine(1)
                            stTriAngle(idx2).BasePntB = stPolyLine(2)
                            Exit For
                        End If
                    Next idx2

                    ' A try counts only if its smallest recorded distance beats the current bar
                    ' and the triangle areas add up to TtlSqr within 1. Otherwise flgTriangle
                    ' stays -1 and the next try starts again from stStrtPoly.
                    If iSikii < MinDst Then
                        '位置が確定しており、かつ三角形が多角形に的確に配置されている場合
                        If stTriAngle IsNot Nothing Then
                            baseC1 = 0
                            vertC = UBound(stTriAngle)
                            For idx = 0 To vertC
                                BasePoints(0) = stTriAngle(idx).TopPnt
                                BasePoints(1) = stTriAngle(idx).BasePntA
                                BasePoints(2) = stTriAngle(idx).BasePntB
                                dti1 = AreaCal(BasePoints)
                                baseC1 += dti1
                            Next idx
                            '算出に成功した
                            If Math.Abs(TtlSqr - baseC1) < 1 Then
                                flgTriangle = 1
                            Else
                                flgTriangle = -1
                            End If
                        Else
                            flgTriangle = -1
                        End If
                    Else
                        flgTriangle = -1
                    End If
                    idxTry += 1
                Loop
            End If
        Else
            '3点は必ず三角形分割できる
            ReDim stTriAngle(0)
            ' stStrtPoly must hold at least three points here, because reading stStrtPoly(2) fails
            ' with fewer.
            stTriAngle(0).TopPnt = stStrtPoly(0)
            stTriAngle(0).BasePntA = stStrtPoly(1)
            stTriAngle(0).BasePntB = stStrtPoly(2)
        End If

        '三角形個数をカウント
        rstgetu = -1

        ' rstgetu counts the triangles of positive area, starting from -1, so it ends as the last
        ' index to keep: four slots with three non-zero areas give 2. When the sum matches TtlSqr,
        ' the array is cut to its first rstgetu + 1 entries, which drops zero-area entries only if
        ' they sit at the end. On a mismatch the array is left unchanged and an error box asks the
        ' user to try again.
        baseC1 = 0
        If stTriAngle IsNot Nothing Then
            vertC = UBound(stTriAngle)
            For idx = 0 To vertC
                BasePoints(0) = stTriAngle(idx).TopPnt
                BasePoints(1) = stTriAngle(idx).BasePntA
                BasePoints(2) = stTriAngle(idx).BasePntB
                rst1 = AreaCal(BasePoints)
                If rst1 > 0 Then
                    rstgetu += 1
                End If
                baseC1 += rst1
            Next idx
            '算出に成功した
            If Math.Abs(TtlSqr - baseC1) < 1 Then
                ReDim Preserve stTriAngle(rstgetu)
            Else
                MessageBox.Show("三斜求積に失敗しました。" + vbCrLf + "再度試行して下さい。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each triangle, finds the foot of the height from each corner to the opposite side and
    ''' keeps the corner with the shortest height as TopPnt. Since base times height is twice the
    ''' area for every choice, this makes the longest side the base. It then stores the foot as
    ''' Axis, the centroid as Focus, and the height and base lengths. stTriAngle must be filled,
    ''' since UBound fails on Nothing.
    ''' </summary>
    Public Sub AxisMake()
        Dim idx, vertC As Integer
        Dim baseX1, baseY1, baseX2, baseY2, baseX3, baseY3, tmptX1, tmptY1, AxisX, AxisY As Double
        Dim HeightSq, BaseSq, strdblA, strdblB, strdblC, strdblD As Double

        vertC = UBound(stTriAngle)
        For idx = 0 To vertC
            baseX1 = stTriAngle(idx).TopPnt.ptX
            baseY1 = stTriAngle(idx).TopPnt.ptY
            baseX2 = stTriAngle(idx).BasePntA.ptX
            baseY2 = stTriAngle(idx).BasePntA.ptY
            baseX3 = stTriAngle(idx).BasePntB.ptX
            baseY3 = stTriAngle(idx).BasePntB.ptY
            ' The base line is y = A·x + D with A = dy/dx, and the line through the apex at right
            ' angles is y = -B·x + C with B = dx/dy; they meet at x = (C - D)/(A + B). For base
            ' (0,0)–(2,2) and apex (0,2): A = B = 1, C = 2, D = 0, so the foot is (1,1) and
            ' height² is 2. This first candidate treats a base as vertical or horizontal only on
            ' exact zero differences.
            If Math.Abs(baseX3 - baseX2) > 0 And Math.Abs(baseY3 - baseY2) > 0 Then
                strdblA = (baseY3 - baseY2) / (baseX3 - baseX2)
                strdblB = (baseX3 - baseX2) / (baseY3 - baseY2)
                strdblC = baseY1 + strdblB * baseX1
                strdblD = baseY2 - strdblA * baseX2

                If Math.Abs(strdblA + strdblB) > 0 Then
                    tmptX1 = (strdblC - strdblD) / (strdblA + strdblB)
                    tmptY1 = (strdblC - strdblD) / (strdblA + strdblB) * strdblA + strdblD
                End If
            Else
                '底辺が垂直または水平の場合
                If baseX3 - baseX2 = 0 Then
                    ' Vertical base: the foot takes the base's x and the apex's y.
                    tmptX1 = baseX3
                    tmptY1 = baseY1
                ElseIf baseY3 - baseY2 = 0 Then
                    ' Horizontal base: the foot takes the apex's x and the base's y, so apex (0,2)
                    ' over base (-1,0)–(3,0) gives foot (0,0).
                    tmptX1 = baseX1
                    tmptY1 = baseY3
                End If
            End If
            ' Best-so-far values, kept squared so the candidates compare without square roots.
            HeightSq = (tmptX1 - baseX1) ^ 2 + (tmptY1 - baseY1) ^ 2
            BaseSq = (baseY3 - baseY2) ^ 2 + (baseX3 - baseX2) ^ 2
            AxisX = tmptX1
            AxisY = tmptY1

            ' Second candidate: BasePntA as apex over side TopPnt–BasePntB, with a 0.000001
            ' tolerance for vertical or horizontal bases.
            baseX1 = stTriAngle(idx).BasePntA.ptX
            baseY1 = stTriAngle(idx).BasePntA.ptY
            baseX2 = stTriAngle(idx).TopPnt.ptX
            baseY2 = stTriAngle(idx).TopPnt.ptY
            baseX3 = stTriAngle(idx).BasePntB.ptX
            baseY3 = stTriAngle(idx).BasePntB.ptY

            If Math.Abs(baseX3 - baseX2) > 0.000001 And Math.Abs(baseY3 - baseY2) > 0.000001 Then
                strdblA = (baseY3 - baseY2) / (baseX3 - baseX2)
                strdblB = (baseX3 - baseX2) / (baseY3 - baseY2)
                strdblC = baseY1 + strdblB * baseX1
                strdblD = baseY2 - strdblA * baseX2
                If Math.Abs(strdblA + strdblB) > 0.000001 Then
                    tmptX1 = (strdblC - strdblD) / (strdblA + strdblB)
                    tmptY1 = (strdblC - strdblD) / (strdblA + strdblB) * strdblA + strdblD
                End If
            Else
                '底辺が垂直または水平の場合
                If Math.Abs(baseX3 - baseX2) <= 0.000001 Then
                    tmptX1 = baseX3
                    tmptY1 = baseY1
                ElseIf Math.Abs(baseY3 - baseY2) <= 0.000001 Then
                    tmptX1 = baseX1
                    tmptY1 = baseY3
                End If
            End If

            ' Strict comparison, so on equal heights the earlier corner stays on top. When this
            ' candidate is taken, the corners are rewritten so the new apex is TopPnt and the old
            ' TopPnt becomes BasePntA.
            If (tmptX1 - baseX1) ^ 2 + (tmptY1 - baseY1) ^ 2 < HeightSq Then
                HeightSq = (tmptX1 - baseX1) ^ 2 + (tmptY1 - baseY1) ^ 2
                BaseSq = (baseY3 - baseY2) ^ 2 + (baseX3 - baseX2) ^ 2
                AxisX = tmptX1
                AxisY = tmptY1
                stTriAngle(idx).TopPnt.ptX = baseX1
                stTriAngle(idx).TopPnt.ptY = baseY1
                stTriAngle(idx).BasePntA.ptX = baseX2
                stTriAngle(idx).BasePntA.ptY = baseY2
                stTriAngle(idx).BasePntB.ptX = baseX3
                stTriAngle(idx).BasePntB.ptY = baseY3
            End If

            ' The third candidate reads the triangle as possibly rewritten above. Either way its
            ' base is the two corners other than BasePntB, so the test is the same.
            baseX1 = stTriAngle(idx).BasePntB.ptX
            baseY1 = stTriAngle(idx).BasePntB.ptY
            baseX2 = stTriAngle(idx).TopPnt.ptX
            baseY2 = stTriAngle(idx).TopPnt.ptY
            baseX3 = stTriAngle(idx).BasePntA.ptX
            baseY3 = stTriAngle(idx).BasePntA.ptY
            If Math.Abs(baseX3 - baseX2) > 0.000001 And Math.Abs(baseY3 - baseY2) > 0.000001 Then
                '底辺の傾きと垂線の傾き
                strdblA = (baseY3 - baseY2) / (baseX3 - baseX2)
                strdblB = (baseX3 - baseX2) / (baseY3 - baseY2)
                strdblC = baseY1 + strdblB * baseX1
                strdblD = baseY2 - strdblA * baseX2
                If Math.Abs(strdblA + strdblB) > 0.000001 Then
                    tmptX1 = (strdblC - strdblD) / (strdblA + strdblB)
                    tmptY1 = (strdblC - strdblD) / (strdblA + strdblB) * strdblA + strdblD
                End If
            Else
                '底辺が垂直または水平の場合
                If Math.Abs(baseX3 - baseX2) <= 0.000001 Then
                    tmptX1 = baseX3
                    tmptY1 = baseY1
                ElseIf Math.Abs(baseY3 - baseY2) <= 0.000001 Then
                    tmptX1 = baseX1
                    tmptY1 = baseY3
                End If
            End If
            ' Taken only if shorter than the best of the first two. BasePntB then becomes TopPnt,
            ' and the current TopPnt and BasePntA become BasePntA and BasePntB.
            If (tmptX1 - baseX1) ^ 2 + (tmptY1 - baseY1) ^ 2 < HeightSq Then
                HeightSq = (tmptX1 - baseX1) ^ 2 + (tmptY1 - baseY1) ^ 2
                BaseSq = (baseY3 - baseY2) ^ 2 + (baseX3 - baseX2) ^ 2
                AxisX = tmptX1
                AxisY = tmptY1
                stTriAngle(idx).TopPnt.ptX = baseX1
                stTriAngle(idx).TopPnt.ptY = baseY1
                stTriAngle(idx).BasePntA.ptX = baseX2
                stTriAngle(idx).BasePntA.ptY = baseY2
                stTriAngle(idx).BasePntB.ptX = baseX3
                stTriAngle(idx).BasePntB.ptY = baseY3
            End If

            ' Axis is the foot of the chosen height and Focus is the mean of the three corners.
            ' height and BaseLng are the square roots of the kept squares.
            stTriAngle(idx).Axis.ptX = AxisX
            stTriAngle(idx).Axis.ptY = AxisY
            stTriAngle(idx).Focus.ptX = (stTriAngle(idx).TopPnt.ptX + stTriAngle(idx).BasePntA.ptX + stTriAngle(idx).BasePntB.ptX) / 3
            stTriAngle(idx).Focus.ptY = (stTriAngle(idx).TopPnt.ptY + stTriAngle(idx).BasePntA.ptY + stTriAngle(idx).BasePntB.ptY) / 3
            stTriAngle(idx).height = Math.Sqrt(HeightSq)
            stTriAngle(idx).BaseLng = Math.Sqrt(BaseSq)
        Next idx
    End Sub
    ''' <summary>
    ''' Computes the line end points and text anchor points of a table in stTable, with one row per
    ''' entry of stTriAngle plus a header row, sum rows and an optional title row. Horizontal units
    ''' are a third of siTxtTypeW and vertical units a third of siTxtTypeH. Every row is 4 vertical
    ''' units tall, with rows growing downward from y = 0. iHyouType 1 gives four column lines and
    ''' one sum row; any other value gives five column lines and two sum rows.
    ''' </summary>
    Public Sub TableMake(ByVal ACADflg As Boolean)
        Dim idx, vertC, rstgetu As Integer
        Dim tblDSitaniMax, tblDSayorisu As Double
        Dim y1 As Single
        Dim ydimsA As Single
        tblDSitaniMax = siTxtTypeH / 3
        tblDSayorisu = siTxtTypeW / 3

        ' With ACADflg set, every text anchor (but none of the lines) moves up by 0.15 text
        ' heights.
        If ACADflg Then
            y1 = siTxtTypeH * 0.15
        Else
            y1 = 0
        End If

        vertC = UBound(stTriAngle)
        ' A non-empty sHyouName adds a title row at the top. ydimsA then pushes the header, the
        ' contents and the starts of the inner column lines down by one row.
        If sHyouName = "" Then
            ydimsA = 0
        Else
            ydimsA = 1
        End If
        If iHyouType = 1 Then
            ' Band count: the optional title, the header, one band per triangle and one sum row.
            ' Three triangles (vertC = 2) with a title give rstgetu = 6, so there are 7 horizontal
            ' lines at 0, -4, …, -24 units.
            rstgetu = 1 + vertC + 2 + ydimsA
            ReDim stTable.Rows(rstgetu)
            ReDim stTable.Columns(3)
            ReDim stTable.TopMdsPst(2)
            ReDim stTable.CntnsPst(vertC, 2)
            ReDim stTable.BtmSum1Pst(1)
            '--------Table
            For idx = 0 To rstgetu
                stTable.Rows(idx).StPoint.ptX = 0 * tblDSayorisu
                stTable.Rows(idx).StPoint.ptY = -4 * idx * tblDSitaniMax
                stTable.Rows(idx).EnPoint.ptX = (89) * tblDSayorisu
                stTable.Rows(idx).EnPoint.ptY = -4 * idx * tblDSitaniMax
            Next idx

            stTable.Columns(0).StPoint.ptX = 0
            stTable.Columns(0).StPoint.ptY = 0
            stTable.Columns(0).EnPoint.ptX = 0
            stTable.Columns(0).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax
            stTable.Columns(1).StPoint.ptX = (12) * tblDSayorisu
            stTable.Columns(1).StPoint.ptY = -4 * ydimsA * tblDSitaniMax
            stTable.Columns(1).EnPoint.ptX = (12) * tblDSayorisu
            stTable.Columns(1).EnPoint.ptY = (-4 * (rstgetu) + 4 * 1) * tblDSitaniMax
            stTable.Columns(2).StPoint.ptX = (63) * tblDSayorisu
            stTable.Columns(2).StPoint.ptY = -4 * ydimsA * tblDSitaniMax
            stTable.Columns(2).EnPoint.ptX = (63) * tblDSayorisu
            stTable.Columns(2).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax
            stTable.Columns(3).StPoint.ptX = (89) * tblDSayorisu
            stTable.Columns(3).StPoint.ptY = 0
            stTable.Columns(3).EnPoint.ptX = (89) * tblDSayorisu
            stTable.Columns(3).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax
            '表タイトル
            stTable.MidashPst.ptX = (3) * tblDSayorisu
            stTable.MidashPst.ptY = -3.6 * tblDSitaniMax + y1

            ' Text sits 3.6 units below the top of its row, which is 0.4 above the row's bottom
            ' line. The header texts share the first row below the title.
            stTable.TopMdsPst(0).ptX = (3) * tblDSayorisu
            stTable.TopMdsPst(0).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            stTable.TopMdsPst(1).ptX = (18) * tblDSayorisu
            stTable.TopMdsPst(1).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            stTable.TopMdsPst(2).ptX = (67) * tblDSayorisu
            stTable.TopMdsPst(2).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            '表内容
            For idx = 0 To vertC
                ' Triangle idx uses the band that starts 4 + 4·idx units below the header's top;
                ' without a title, idx 0 has its text at -7.6 units.
                stTable.CntnsPst(idx, 0).ptX = (5) * tblDSayorisu
                stTable.CntnsPst(idx, 0).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
                stTable.CntnsPst(idx, 1).ptX = (18) * tblDSayorisu
                stTable.CntnsPst(idx, 1).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
                stTable.CntnsPst(idx, 2).ptX = (67) * tblDSayorisu
                stTable.CntnsPst(idx, 2).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            Next idx
            '合計
            stTable.BtmSum1Pst(0).ptX = (28) * tblDSayorisu
            ' The sum texts sit 0.4 units above the table's bottom line, at -4·rstgetu.
            stTable.BtmSum1Pst(0).ptY = (-4 * rstgetu + 0.4) * tblDSitaniMax + y1
            stTable.BtmSum1Pst(1).ptX = (67) * tblDSayorisu
            stTable.BtmSum1Pst(1).ptY = (-4 * rstgetu + 0.4) * tblDSitaniMax + y1
        Else
            ' One more band than type 1, for the second sum row, so rstgetu = vertC + 4 + ydimsA.
            rstgetu = 1 + vertC + 2 + 1 + ydimsA
            ReDim stTable.Rows(rstgetu)
            ReDim stTable.Columns(4)
            ReDim stTable.TopMdsPst(4)
            ReDim stTable.CntnsPst(vertC, 4)
            ReDim stTable.BtmSum1Pst(1)
            ReDim stTable.BtmSum2Pst(1)
            '--------Table
            For idx = 0 To rstgetu
                stTable.Rows(idx).StPoint.ptX = 0 * tblDSayorisu
                stTable.Rows(idx).StPoint.ptY = -4 * idx * tblDSitaniMax
                ' In this layout every horizontal line spans 0 to 78 units.
                stTable.Rows(idx).EnPoint.ptX = (78) * tblDSayorisu
                stTable.Rows(idx).EnPoint.ptY = -4 * idx * tblDSitaniMax
            Next idx

            stTable.Columns(0).StPoint.ptX = 0
            stTable.Columns(0).StPoint.ptY = 0
            stTable.Columns(0).EnPoint.ptX = 0
            stTable.Columns(0).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax

            stTable.Columns(1).StPoint.ptX = (12) * tblDSayorisu
            stTable.Columns(1).StPoint.ptY = -4 * ydimsA * tblDSitaniMax
            stTable.Columns(1).EnPoint.ptX = (12) * tblDSayorisu
            stTable.Columns(1).EnPoint.ptY = (-4 * (rstgetu) + 4 * 2) * tblDSitaniMax

            stTable.Columns(2).StPoint.ptX = (32) * tblDSayorisu
            stTable.Columns(2).StPoint.ptY = -4 * ydimsA * tblDSitaniMax
            stTable.Columns(2).EnPoint.ptX = (32) * tblDSayorisu
            stTable.Columns(2).EnPoint.ptY = (-4 * (rstgetu) + 4 * 2) * tblDSitaniMax

            stTable.Columns(3).StPoint.ptX = (52) * tblDSayorisu
            stTable.Columns(3).StPoint.ptY = -4 * ydimsA * tblDSitaniMax
            stTable.Columns(3).EnPoint.ptX = (52) * tblDSayorisu
            stTable.Columns(3).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax

            stTable.Columns(4).StPoint.ptX = (78) * tblDSayorisu
            stTable.Columns(4).StPoint.ptY = 0
            stTable.Columns(4).EnPoint.ptX = (78) * tblDSayorisu
            stTable.Columns(4).EnPoint.ptY = -4 * (rstgetu) * tblDSitaniMax
            '表タイトル
            stTable.MidashPst.ptX = (3) * tblDSayorisu
            stTable.MidashPst.ptY = -3.6 * tblDSitaniMax + y1

            ' Header anchors sit at 3, 15, 35 and 56 units, a few units right of each column line.
            stTable.TopMdsPst(0).ptX = (3) * tblDSayorisu
            stTable.TopMdsPst(0).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1

            stTable.TopMdsPst(1).ptX = (15) * tblDSayorisu
            stTable.TopMdsPst(1).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1

            stTable.TopMdsPst(2).ptX = (35) * tblDSayorisu
            stTable.TopMdsPst(2).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1

            stTable.TopMdsPst(3).ptX = (56) * tblDSayorisu
            stTable.TopMdsPst(3).ptY = -3.6 * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            '表内容
            For idx = 0 To vertC
                stTable.CntnsPst(idx, 0).ptX = (5) * tblDSayorisu
                stTable.CntnsPst(idx, 0).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
                stTable.CntnsPst(idx, 1).ptX = (15) * tblDSayorisu
                stTable.CntnsPst(idx, 1).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
                stTable.CntnsPst(idx, 2).ptX = (35) * tblDSayorisu
                stTable.CntnsPst(idx, 2).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
                stTable.CntnsPst(idx, 3).ptX = (56) * tblDSayorisu
                stTable.CntnsPst(idx, 3).ptY = (-4 - 4 * idx - 3.6) * tblDSitaniMax - 4 * ydimsA * tblDSitaniMax + y1
            Next idx
            '合計
            stTable.BtmSum1Pst(0).ptX = (20) * tblDSayorisu
            ' BtmSum1Pst sits in the second-to-last band, whose bottom is at -4·(rstgetu - 1), and
            ' BtmSum2Pst sits in the last band.
            stTable.BtmSum1Pst(0).ptY = (-4 * (rstgetu - 1) + 0.4) * tblDSitaniMax + y1
            stTable.BtmSum1Pst(1).ptX = (56) * tblDSayorisu
            stTable.BtmSum1Pst(1).ptY = (-4 * (rstgetu - 1) + 0.4) * tblDSitaniMax + y1

            stTable.BtmSum2Pst(0).ptX = (20) * tblDSayorisu
            stTable.BtmSum2Pst(0).ptY = (-4 * rstgetu + 0.4) * tblDSitaniMax + y1
            stTable.BtmSum2Pst(1).ptX = (56) * tblDSayorisu
            stTable.BtmSum2Pst(1).ptY = (-4 * rstgetu + 0.4) * tblDSitaniMax + y1
        End If
    End Sub

End Module
