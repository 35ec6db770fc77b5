Imports ClassLibraryThings

''' <summary>
''' The main window. Jw_cad runs the program as an external transformation: on start the selection
''' and settings are read from JWC_TEMP.TXT in the current folder, and each run writes the triangles
''' and the area table back into that file, which Jw_cad draws after the program exits.
''' </summary>
Public Class Form1
    Private Const sJwcTemp As String = "JWC_TEMP.TXT"
    ' 表の左上の点（hp1）
    Private dHp1X, dHp1Y As Double
    ' 底辺・高さと面積の小数点以下の桁数
    Private iLngDecimal, iSqrDecimal As Integer
    ''' <summary>
    ''' Stays False until the first Run click. Every later click first reloads stStrtPoly from the
    ''' vertex file before the polygon is split again.
    ''' </summary>
    Private bRunDone As Boolean

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBoxMode.SelectedIndex = 0
        ComboBoxHyouType.SelectedIndex = 0
        ReadJwcTemp()
    End Sub

    ''' <summary>
    ''' Reads the selected lines, chained end to end into stStrtPoly, the current layer group's
    ''' scale, the current text type's size in real-size mm, and the clicked point hp1.
    ''' </summary>
    Private Sub ReadJwcTemp()
        ' Each array stays Nothing unless its hs, hcw or hch line appears. The text size below
        ' indexes all three without a check, so a file lacking any of them raises an exception
        ' there.
        Dim sScale() As String = Nothing, sWidth() As String = Nothing, sHeight() As String = Nothing
        ' These defaults apply when the file has no lg line or no numeric cn line. When a key
        ' repeats, the last line with it wins.
        Dim iGroup As Integer = 0, iTxtType As Integer = 1
        Dim lstLine As New List(Of Double())
        Dim dX, dY As Double
        ' This uses the same encoding that WriteJwcTemp writes with, so the Japanese texts keep
        ' one encoding in both directions.
        For Each sLine As String In IO.File.ReadAllLines(sJwcTemp, System.Text.Encoding.Default)
            ' RemoveEmptyEntries collapses runs of spaces, so s(0) is the keyword (or the first
            ' number) and the values follow in order.
            Dim s() As String = sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If sLine.StartsWith(" ") Then
                ' Val reads the leading number with '.' as the decimal point whatever the culture,
                ' and gives 0 for a token that is not a number.
                lstLine.Add(New Double() {Val(s(0)), Val(s(1)), Val(s(2)), Val(s(3))})
            ElseIf sLine.StartsWith("hs") Then
                ' The scale of layer group g sits at s(g + 1), because s(0) is the keyword itself.
                sScale = s
            ElseIf sLine.StartsWith("hcw") Then
                sWidth = s
            ElseIf sLine.StartsWith("hch") Then
                sHeight = s
            ElseIf sLine.StartsWith("hp1") Then
                dHp1X = Val(s(1))
                dHp1Y = Val(s(2))
            ElseIf sLine.StartsWith("lg") Then
                ' The group number is hexadecimal after the two-letter prefix. For example, "lgA"
                ' gives 10, whose scale is read from sScale(11).
                iGroup = Convert.ToInt32(s(0).Substring(2), 16)
            ElseIf sLine.StartsWith("cn") AndAlso IsNumeric(s(0).Substring(2)) Then
                iTxtType = CInt(s(0).Substring(2))
            End If
        Next
        ' The text size is taken per the sample: width 3 for type 3 times scale 200 gives 600 mm
        ' real size.
        siTxtTypeW = Val(sWidth(iTxtType)) * Val(sScale(iGroup + 1))
        siTxtTypeH = Val(sHeight(iTxtType)) * Val(sScale(iGroup + 1))
        ' The path is fixed as an absolute path at load time. ButtonRun_Click reads it back on
        ' later runs as alternating x and y lines.
        sFilePathD2 = IO.Path.GetFullPath("JWC_SANSYA.TXT")

        ' 始点から、その点を端に持つ線をたどって反対の端点へ進む
        ReDim stStrtPoly(lstLine.Count - 1)
        ' An empty selection makes lstLine(0) throw here. The walk starts from the first line's
        ' start point.
        dX = lstLine(0)(0)
        dY = lstLine(0)(1)
        For idx As Integer = 0 To UBound(stStrtPoly)
            stStrtPoly(idx).ptX = dX
            stStrtPoly(idx).ptY = dY
            For Each dLine As Double() In lstLine
                ' Either end may match, so line direction does not matter. With lines
                ' (0,0)-(10,0), (0,10)-(0,0) and (10,0)-(0,10), the walk gives the vertices (0,0),
                ' (10,0), (0,10). If no remaining line touches the point, it repeats in the
                ' following vertices.
                If Math.Abs(dLine(0) - dX) < 0.001 And Math.Abs(dLine(1) - dY) < 0.001 Then
                    dX = dLine(2)
                    dY = dLine(3)
                ElseIf Math.Abs(dLine(2) - dX) < 0.001 And Math.Abs(dLine(3) - dY) < 0.001 Then
                    dX = dLine(0)
                    dY = dLine(1)
                Else
                    Continue For
                End If
                ' The used line is removed so the walk cannot turn back along it. Removing inside
                ' For Each is valid only because Exit For follows at once; the enumerator would
                ' throw on its next step.
                lstLine.Remove(dLine)
                Exit For
            Next
        Next idx
    End Sub

    Private Sub ButtonRun_Click(sender As Object, e As EventArgs) Handles ButtonRun.Click
        If bRunDone Then
            ' SansyaMain は stStrtPoly を削るので、頂点ファイルに残る読み込み時の多角形へ戻す
            Dim sLines() As String = IO.File.ReadAllLines(sFilePathD2, System.Text.Encoding.Default)
            ' x and y sit on alternating lines, so the vertex count is the line count \ 2. CDbl
            ' parses with the current culture, unlike Val.
            ReDim stStrtPoly(sLines.Length \ 2 - 1)
            For idx As Integer = 0 To UBound(stStrtPoly)
                stStrtPoly(idx).ptX = CDbl(sLines(idx * 2))
                stStrtPoly(idx).ptY = CDbl(sLines(idx * 2 + 1))
            Next idx
        End If
        ' The flag is set before the work, so any later click reloads the polygon first.
        bRunDone = True
        ' The form's choices are copied into Hairetsu's shared fields, where TableValueMake and
        ' WriteJwcTemp read them.
        iKaisekiMode = ComboBoxMode.SelectedIndex
        iHyouType = ComboBoxHyouType.SelectedIndex
        iDecimal = CInt(NumericUpDownDecimal.Value)
        sHyouName = TextBoxHyouName.Text
        SansyaMain()
        AxisMake()
        ' TableValueMake must run before WriteJwcTemp, which uses its stTriOutput, totals,
        ' iLngDecimal and iSqrDecimal.
        TableValueMake()
        ' Jw_cad の文字の基点（AutoCAD では True）
        TableMake(False)
        WriteJwcTemp()
        ' These buttons are enabled only once a run has filled stTriOutput and the totals.
        ButtonExcelNew.Enabled = True
        ButtonExcelOpen.Enabled = True
    End Sub

    ''' <summary>
    ''' Fills stTriOutput and the totals. Base and height in m are rounded to the places that
    ''' ExcelWork shows them with, and each area is worked from those and rounded to iDecimal
    ''' places: base × height ÷ 2 with its formula for type 1, base × height (倍面積) for type 0.
    ''' </summary>
    Public Sub TableValueMake()
        Dim dBase, dHeight As Double
        ' Base and height get fewer places than the area: iDecimal 3 or 4 gives 2, and 5 or 6
        ' gives 3. Any value outside 0 to 6 gives 0.
        Select Case iDecimal
            Case 0 To 2
                iLngDecimal = iDecimal
            Case 3, 4
                iLngDecimal = 2
            Case 5, 6
                iLngDecimal = 3
            Case Else
                iLngDecimal = 0
        End Select
        iSqrDecimal = If(iDecimal >= 0 And iDecimal <= 6, iDecimal, 0)

        ReDim stTriOutput(UBound(stTriAngle))
        SqrSumOutPut = 0
        For idx As Integer = 0 To UBound(stTriAngle)
            ' Millimetres become metres here. AwayFromZero turns 0.125 into 0.13, where banker's
            ' rounding would give 0.12.
            dBase = Math.Round(stTriAngle(idx).BaseLng / 1000, iLngDecimal, MidpointRounding.AwayFromZero)
            dHeight = Math.Round(stTriAngle(idx).height / 1000, iLngDecimal, MidpointRounding.AwayFromZero)
            ' The area is worked from the rounded figures, so the table's numbers multiply out. In
            ' the sample, 12.00 × 9.00 gives 108.00 for type 0, or 54.00 for type 1.
            If iHyouType = 1 Then
                stTriOutput(idx).Calcul = dBase.ToString("F" & iLngDecimal) & "×" & dHeight.ToString("F" & iLngDecimal) & "÷2"
                stTriOutput(idx).Squar = Math.Round(dBase * dHeight / 2, iSqrDecimal, MidpointRounding.AwayFromZero)
            Else
                stTriOutput(idx).Squar = Math.Round(dBase * dHeight, iSqrDecimal, MidpointRounding.AwayFromZero)
            End If
            SqrSumOutPut += stTriOutput(idx).Squar
        Next idx
        ' The sum of already rounded areas is rounded again to drop floating residue. In the
        ' sample, S = 425.09 and S/2 = 212.545, which rounds to 212.55.
        SqrSumOutPut = Math.Round(SqrSumOutPut, iSqrDecimal, MidpointRounding.AwayFromZero)
        SqrSumOutPut2 = Math.Round(SqrSumOutPut / 2, iSqrDecimal, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Rewrites JWC_TEMP.TXT for Jw_cad to draw: each triangle's edges, its height from TopPnt to
    ''' Axis and its number at Focus, then the table's lines and texts moved to hp1.
    ''' </summary>
    Private Sub WriteJwcTemp()
        Dim lstOut As New List(Of String)
        ' These are fixed-point format strings, for example "F2" for two places.
        Dim sLng As String = "F" & iLngDecimal, sSqr As String = "F" & iSqrDecimal
        For idx As Integer = 0 To UBound(stTriAngle)
            With stTriAngle(idx)
                ' Triangles are drawn at their own coordinates with no offset. Each one gives four
                ' line records: three edges and the height.
                AddLine(lstOut, .TopPnt, .BasePntA, 0, 0)
                AddLine(lstOut, .BasePntA, .BasePntB, 0, 0)
                AddLine(lstOut, .BasePntB, .TopPnt, 0, 0)
                AddLine(lstOut, .TopPnt, .Axis, 0, 0)
                AddText(lstOut, .Focus, CStr(idx + 1), 0, 0)
            End With
        Next idx

        ' Table positions are relative to the table's origin and are moved by hp1 when written.
        For Each stLine In stTable.Rows.Concat(stTable.Columns)
            AddLine(lstOut, stLine.StPoint, stLine.EnPoint, dHp1X, dHp1Y)
        Next
        If sHyouName <> "" Then
            AddText(lstOut, stTable.MidashPst, sHyouName, dHp1X, dHp1Y)
        End If
        Dim sMidashi() As String
        If iHyouType = 1 Then
            sMidashi = {"番号", "計算式(m)", "面積(㎡)"}
        Else
            sMidashi = {"番号", "底辺(m)", "高さ(m)", "倍面積(㎡)"}
        End If
        For idx As Integer = 0 To UBound(sMidashi)
            AddText(lstOut, stTable.TopMdsPst(idx), sMidashi(idx), dHp1X, dHp1Y)
        Next idx
        For idx As Integer = 0 To UBound(stTriAngle)
            AddText(lstOut, stTable.CntnsPst(idx, 0), CStr(idx + 1), dHp1X, dHp1Y)
            If iHyouType = 1 Then
                AddText(lstOut, stTable.CntnsPst(idx, 1), stTriOutput(idx).Calcul, dHp1X, dHp1Y)
                AddText(lstOut, stTable.CntnsPst(idx, 2), stTriOutput(idx).Squar.ToString(sSqr), dHp1X, dHp1Y)
            Else
                ' Type 0 shows base and height formatted straight from the millimetre values
                ' divided by 1000, to iLngDecimal places.
                AddText(lstOut, stTable.CntnsPst(idx, 1), (stTriAngle(idx).BaseLng / 1000).ToString(sLng), dHp1X, dHp1Y)
                AddText(lstOut, stTable.CntnsPst(idx, 2), (stTriAngle(idx).height / 1000).ToString(sLng), dHp1X, dHp1Y)
                AddText(lstOut, stTable.CntnsPst(idx, 3), stTriOutput(idx).Squar.ToString(sSqr), dHp1X, dHp1Y)
            End If
        Next idx
        If iHyouType = 1 Then
            AddText(lstOut, stTable.BtmSum1Pst(0), "合計", dHp1X, dHp1Y)
        Else
            AddText(lstOut, stTable.BtmSum1Pst(0), "合計（S）", dHp1X, dHp1Y)
            AddText(lstOut, stTable.BtmSum2Pst(0), "面積（S/2）", dHp1X, dHp1Y)
            ' For type 0, the S/2 value is written before the S value, and the tests rely on that
            ' text order.
            AddText(lstOut, stTable.BtmSum2Pst(1), SqrSumOutPut2.ToString(sSqr), dHp1X, dHp1Y)
        End If
        AddText(lstOut, stTable.BtmSum1Pst(1), SqrSumOutPut.ToString(sSqr), dHp1X, dHp1Y)
        ' The file is overwritten with drawing records only; the header lines read at load are not
        ' kept.
        IO.File.WriteAllLines(sJwcTemp, lstOut, System.Text.Encoding.Default)
    End Sub

    Private Sub AddLine(ByVal lstOut As List(Of String), ByVal pnt1 As Point, ByVal pnt2 As Point, ByVal dX As Double, ByVal dY As Double)
        ' This is the same leading-space form that ReadJwcTemp reads as a line. Point (0, 0) with
        ' hp1 (25000, 15000) becomes " 25000 15000 …".
        lstOut.Add(" " & (pnt1.ptX + dX) & " " & (pnt1.ptY + dY) & " " & (pnt2.ptX + dX) & " " & (pnt2.ptY + dY))
    End Sub

    Private Sub AddText(ByVal lstOut As List(Of String), ByVal pnt As Point, ByVal sText As String, ByVal dX As Double, ByVal dY As Double)
        ' The text is the sixth space-separated field, after "ch", x, y and two fixed fields, so
        ' it may itself contain spaces.
        lstOut.Add("ch " & (pnt.ptX + dX) & " " & (pnt.ptY + dY) & " 1 0 " & sText)
    End Sub

    Private Sub ButtonExcelNew_Click(sender As Object, e As EventArgs) Handles ButtonExcelNew.Click
        NewExcelWork().ExcelNew()
    End Sub

    Private Sub ButtonExcelOpen_Click(sender As Object, e As EventArgs) Handles ButtonExcelOpen.Click
        NewExcelWork().ExcelOpen()
    End Sub

    Private Function NewExcelWork() As ExcelWork
        ' A new ExcelWork is built on each click, so edits to the path, sheet and top-cell boxes
        ' apply without another run.
        Return New ExcelWork With {.sPath = TextBoxPath.Text, .SheetName = TextBoxSheet.Text, .TopCellName = TextBoxTopCell.Text}
    End Function
End Class
