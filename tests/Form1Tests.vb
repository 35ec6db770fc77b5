Imports ClassLibraryThings
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' What the program does, each through Form1 as the program starts it, on the sample that Jw_cad
''' writes: a concave lot of six vertices, 212.5 ㎡, text type 3 (3 × 3.5 mm) at the scale 1/200,
''' hp1 at (25000, 15000).
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Coordinates are in mm, so 212.5 ㎡ is 212,500,000 mm².
    ''' </summary>
    Private Const dPolygonArea As Double = 212500000.0
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder and copy of the
    ''' sample.
    ''' </summary>
    Private ReadOnly sFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private frm As Form1

    Public Sub New()
        Directory.CreateDirectory(sFolder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JWC_TEMP.TXT"), Path.Combine(sFolder, "JWC_TEMP.TXT"))
        ' Form1 opens JWC_TEMP.TXT by relative path, so the current directory must point at the
        ' copy before Start.
        Environment.CurrentDirectory = sFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Leftover answers are dropped first so they cannot act on a later test's dialog. The
        ' directory is left before deletion because Windows cannot delete a process's current
        ' directory.
        Answer.Forget()
        frm.Close()
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(sFolder, True)
    End Sub

    Private Sub Start()
        ' Show raises Load, which reads JWC_TEMP.TXT, so SelectLines must be called before Start.
        frm = My.MyProject.Forms.Form1
        ' Mono's dialog opens in the folder it last saved to, which an earlier test has deleted.
        frm.SaveFileDialog1.InitialDirectory = sFolder
        frm.Show()
    End Sub

    ''' <summary>Keeps the sample's header and puts sLines in place of its selected lines.</summary>
    Private Shared Sub SelectLines(ByVal ParamArray sLines() As String)
        ' ReadAllLines finishes and closes the file before WriteAllLines opens it. TakeWhile also
        ' drops any header line that follows the first selected line.
        File.WriteAllLines("JWC_TEMP.TXT", File.ReadAllLines("JWC_TEMP.TXT").TakeWhile(Function(sLine) Not sLine.StartsWith(" ")).Concat(sLines))
    End Sub

    Private Function Run(ByVal iMode As Integer, ByVal iType As Integer, ByVal iDecimals As Integer, ByVal sTitle As String) As String()
        frm.ComboBoxMode.SelectedIndex = iMode
        frm.ComboBoxHyouType.SelectedIndex = iType
        frm.NumericUpDownDecimal.Value = iDecimals
        frm.TextBoxHyouName.Text = sTitle
        frm.ButtonRun.PerformClick()
        Return File.ReadAllLines("JWC_TEMP.TXT", Text.Encoding.Default)
    End Function

    ''' <summary>The triangles' total area, after checking that each has its three edges drawn.</summary>
    Private Function DrawnArea(ByVal sLines() As String) As Double
        For Each tri In stTriAngle
            ' The expected record is built with & on Double, the same conversion AddLine uses, so
            ' the text matches exactly.
            Assert.Contains(" " & tri.TopPnt.ptX & " " & tri.TopPnt.ptY & " " & tri.BasePntA.ptX & " " & tri.BasePntA.ptY, sLines)
            Assert.Contains(" " & tri.BasePntA.ptX & " " & tri.BasePntA.ptY & " " & tri.BasePntB.ptX & " " & tri.BasePntB.ptY, sLines)
            Assert.Contains(" " & tri.BasePntB.ptX & " " & tri.BasePntB.ptY & " " & tri.TopPnt.ptX & " " & tri.TopPnt.ptY, sLines)
        Next
        Return stTriAngle.Sum(Function(tri) AreaCal({tri.TopPnt, tri.BasePntA, tri.BasePntB}))
    End Function

    Private Shared Function Texts(ByVal sLines() As String) As String()
        ' The split stops at six parts so a text that contains spaces stays whole in field 5.
        Return sLines.Where(Function(s) s.StartsWith("ch ")).Select(Function(s) s.Split(New Char() {" "c}, 6)(5)).ToArray()
    End Function

    <Fact>
    Public Sub RunDrawsTrianglesAndTableBackIntoJwcTemp()
        Start()
        Assert.Equal(5, UBound(stStrtPoly))
        ' 3 mm × 200 gives 600, and 3.5 × 200 gives 700.
        Assert.Equal(600.0F, siTxtTypeW)
        Assert.Equal(700.0F, siTxtTypeH)

        Dim sLines() As String = Run(0, 0, 2, "")

        Assert.NotEqual("hq", sLines(0))
        Assert.Equal(4, stTriAngle.Length)
        Assert.Equal(dPolygonArea, DrawnArea(sLines), 0)
        ' 表は hp1 から右へ 78 × 幅/3。線は三角形ごとに辺 3 本と高さ、表の横線 8 本と縦線 5 本
        Assert.Contains(" 25000 15000 40600 15000", sLines)
        ' Four triangles give 4 records each, plus 8 horizontal and 5 vertical table lines, making
        ' 29.
        Assert.Equal(4 * 4 + 8 + 5, sLines.Count(Function(s) s.StartsWith(" ")))
        Assert.Equal({"1", "2", "3", "4", "番号", "底辺(m)", "高さ(m)", "倍面積(㎡)", "1", "12.00", "9.00", "108.00"}, Texts(sLines).Take(12))
        ' The 24 skipped texts are 4 triangle numbers, 4 headers and 4 rows of 4. The S/2 value
        ' 212.55 precedes S, 425.09, as WriteJwcTemp writes them.
        Assert.Equal({"合計（S）", "面積（S/2）", "212.55", "425.09"}, Texts(sLines).Skip(24))
    End Sub

    <Fact>
    Public Sub SecondRunStartsAgainFromThePolygonAsRead()
        Start()
        Run(1, 0, 2, "")
        ' The second run must start from the reloaded polygon, or fewer vertices would be left to
        ' split.
        Dim sLines() As String = Run(2, 1, 2, "求積表")

        Assert.Equal(4, stTriAngle.Length)
        Assert.Equal(dPolygonArea, DrawnArea(sLines), 0)
        Assert.Equal({"求積表", "番号", "計算式(m)", "面積(㎡)"}, Texts(sLines).Skip(4).Take(4))
        ' Index 9 comes after 4 numbers, the title and 3 headers, plus the first row's number.
        Assert.Equal(stTriOutput(0).Calcul, Texts(sLines)(9))
        ' Index 20 is 8 texts plus 4 rows of 3.
        Assert.Equal("合計", Texts(sLines)(20))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    Public Sub EachModeSplitsTheConcavePolygon(ByVal iMode As Integer)
        Start()
        Dim sLines() As String = Run(iMode, 0, 2, "")

        Assert.Equal(4, stTriAngle.Length)
        Assert.All(stTriAngle, Sub(tri) Assert.True(AreaCal({tri.TopPnt, tri.BasePntA, tri.BasePntB}) > 0))
        Assert.Equal(dPolygonArea, DrawnArea(sLines), 0)
    End Sub

    ''' <summary>
    ''' A strip 20 m × 0.5 m whose long edges each hold a vertex 1 mm from a corner. A try that keeps
    ''' such a vertex has a cut under 1 mm and is tried again, so the split comes from a try that
    ''' cuts the vertex away as a triangle without area, and has fewer than four triangles.
    ''' </summary>
    <Fact>
    Public Sub RandomModeCutsAwayAVertexOnAStraightEdge()
        ' The strip measures 20000 × 500 mm, which is 10,000,000 mm². The vertices (1, 0) and
        ' (19999, 500) each lie 1 mm from a corner.
        SelectLines(" 0 0 1 0", " 1 0 20000 0", " 20000 0 20000 500", " 20000 500 19999 500", " 19999 500 0 500", " 0 500 0 0")
        Start()
        Answer.Shown.Clear()
        ' 失敗したときのメッセージに答える
        Answer.Click("OK")

        Dim sLines() As String = Run(3, 0, 2, "")

        ' The queued OK is only a guard; an empty Shown proves no failure message appeared.
        Assert.Empty(Answer.Shown)
        Assert.InRange(stTriAngle.Length, 2, 3)
        Assert.Equal(10000000.0, DrawnArea(sLines), 0)
    End Sub

    <Fact>
    Public Sub FailedSplitSaysSo()
        ' 辺が交差する五角形
        SelectLines(" 0 0 20000 0", " 20000 0 0 10000", " 0 10000 20000 10000", " 20000 10000 10000 20000", " 10000 20000 0 0")
        Start()
        Answer.Shown.Clear()
        Answer.Click("OK")

        Run(0, 0, 2, "")

        ' This is the message box's caption and text, joined by a colon as Answer records them.
        Assert.Equal({"エラー:三斜求積に失敗しました。" & vbCrLf & "再度試行して下さい。"}, Answer.Shown)
    End Sub

    Private Shared Function Cell(ByVal sheet As Object, ByVal iRow As Integer, ByVal iColumn As Integer) As Range
        ' The row and column are 1-based, relative to the sheet's top-left cell.
        Return CType(sheet, Worksheet).Cells(iRow, iColumn)
    End Function

    <Fact>
    Public Sub ExcelNewSavesTheTableWhereTheDialogSays()
        Start()
        Run(0, 1, 3, "")
        Answer.Click("OK")
        ' Answers are taken in the order the dialogs open: OK first, then the file name in the
        ' save dialog.
        Answer.SaveAs(Path.Combine(sFolder, "hyou.xlsx"))

        frm.ButtonExcelNew.PerformClick()

        Dim sheet As Object = New Application().Workbooks.Open(Path.Combine(sFolder, "hyou.xlsx")).Sheets("求積表")
        Assert.Equal({"番号", "底辺(m)", "高さ(m)", "計算式(m)", "面積(㎡)"}, Enumerable.Range(1, 5).Select(Function(c) Cell(sheet, 1, c).Value))
        For iRow As Integer = 2 To 5
            ' The stub's Open returns numeric text as Double, hence CDbl.
            Assert.Equal(CDbl(iRow - 1), Cell(sheet, iRow, 1).Value)
            Assert.Equal(stTriOutput(iRow - 2).Calcul, Cell(sheet, iRow, 4).Value)
            Assert.Equal(stTriOutput(iRow - 2).Squar, Cell(sheet, iRow, 5).Value)
        Next
        Assert.Equal("合計", Cell(sheet, 6, 1).Value)
        Assert.Equal(SqrSumOutPut, Cell(sheet, 6, 5).Value)
        ' iDecimal 3 gives 2 places for base and height ("0.00") and 3 for the area ("0.000").
        Assert.Equal("0.00", Cell(sheet, 3, 2).NumberFormatLocal)
        Assert.Equal("0.000", Cell(sheet, 3, 5).NumberFormatLocal)
    End Sub

    <Fact>
    Public Sub ExcelNewSavesWhereTheDialogShownAgainAfterACancelSays()
        Start()
        Run(0, 1, 3, "")
        Answer.Click("OK")
        ' Cancel closes the save dialog, which is then shown again and takes the file name.
        Answer.Click("Cancel")
        Answer.SaveAs(Path.Combine(sFolder, "hyou.xlsx"))
        ' 保存されなかったときの注意に答える
        Answer.Click("OK")

        frm.ButtonExcelNew.PerformClick()

        Assert.True(File.Exists(Path.Combine(sFolder, "hyou.xlsx")))
    End Sub

    <Fact>
    Public Sub ExcelNewSaysSoWhenTheBookCannotBeSaved()
        Dim sBook As String = Path.Combine(sFolder, "hyou.xlsx")
        ' An existing file makes the save dialog ask before overwriting, which the first of the
        ' two OKs below answers.
        File.WriteAllText(sBook, "")
        Start()
        Run(0, 1, 3, "")
        Answer.Shown.Clear()
        Answer.Click("OK")
        Answer.SaveAs(sBook)
        ' 上書きの確認と、保存できなかった知らせに答える
        Answer.Click("OK")
        Answer.Click("OK")

        ' 開いたままのファイルには書けない
        Using New FileStream(sBook, FileMode.Open, FileAccess.Read, FileShare.None)
            frm.ButtonExcelNew.PerformClick()
        End Using

        Assert.StartsWith("エラー:データは保存されませんでした。", Answer.Shown.Last())
    End Sub

    ''' <summary>A saved workbook with the one sheet Sheet1.</summary>
    Private Function ExistingBook() As String
        Dim sBook As String = Path.Combine(sFolder, "kizon.xlsx")
        ' Call is needed because Visual Basic does not allow a statement to begin with New.
        Call New Application().Workbooks.Add().SaveAs(sBook)
        Return sBook
    End Function

    <Theory>
    <InlineData("Sheet1", "AB12", 12, 28)>
    <InlineData("集計", "B3", 3, 2)>
    Public Sub ExcelOpenWritesIntoTheSheetAtTheTopCell(ByVal sSheet As String, ByVal sTopCell As String, ByVal iRow As Integer, ByVal iColumn As Integer)
        Dim sBook As String = ExistingBook()
        Start()
        Run(0, 0, 1, "")
        frm.TextBoxPath.Text = sBook
        frm.TextBoxSheet.Text = sSheet
        frm.TextBoxTopCell.Text = sTopCell
        Answer.Click("OK")

        frm.ButtonExcelOpen.PerformClick()

        Dim sheet As Object = New Application().Workbooks.Open(sBook).Sheets(sSheet)
        Assert.Equal("番号", Cell(sheet, iRow, iColumn).Value)
        Assert.Equal("倍面積(㎡)", Cell(sheet, iRow, iColumn + 3).Value)
        Assert.Equal(4.0, Cell(sheet, iRow + 4, iColumn).Value)
        Assert.Equal(stTriOutput(3).Squar, Cell(sheet, iRow + 4, iColumn + 3).Value)
        Assert.Equal("合計（S）", Cell(sheet, iRow + 5, iColumn).Value)
        Assert.Equal(SqrSumOutPut2, Cell(sheet, iRow + 6, iColumn + 3).Value)
        ' iDecimal 1 gives 1 place for base and height, hence "0.0".
        Assert.Equal("0.0", Cell(sheet, iRow + 1, iColumn + 1).NumberFormatLocal)
    End Sub

    <Fact>
    Public Sub ExcelOpenWithEmptyTopCellWritesNothing()
        Dim sBook As String = ExistingBook()
        Dim sBefore As String = File.ReadAllText(sBook)
        Start()
        Run(0, 0, 2, "")
        frm.TextBoxPath.Text = sBook
        frm.TextBoxSheet.Text = "Sheet1"

        frm.ButtonExcelOpen.PerformClick()

        ' An empty top cell must leave the workbook file unchanged byte for byte.
        Assert.Equal(sBefore, File.ReadAllText(sBook))
    End Sub
End Class
