' Writes a triangle-area table, taken from the shared Hairetsu members, into Excel through COM
' interop, using ReleaseComObject from Marshal unqualified. ExcelOpen opens the file at sPath and
' writes into the sheet named by SheetName, or into a newly added sheet of that name, starting at
' the cell named by TopCellName. ExcelNew places the same table at A1 of a new sheet in a new
' workbook and hands saving to Form1.SaveFileDialog1. Both methods derive the table height from
' Hairetsu.stTable, write a header, one row per stTriAngle element and the total rows, then close
' the book, quit Excel and release the COM objects held in their variables.
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Keeps no Excel objects between calls. Each method starts its own Excel Application and quits it
''' at the end of its normal path, so the two methods can be called in any order.
''' </summary>
Public Class ExcelWork
    ''' <summary>
    ''' Path handed unchanged to Workbooks.Open by ExcelOpen and used as the save target there.
    ''' ExcelNew does not read it.
    ''' </summary>
    Property sPath As String
    ''' <summary>
    ''' Sheet ExcelOpen writes into. When no sheet in the book has this name, one is added and given
    ''' it. ExcelNew ignores this and uses a fixed sheet name.
    ''' </summary>
    Property SheetName As String
    ''' <summary>
    ''' Cell reference such as "C5" or "AB12" marking the table's upper-left cell in ExcelOpen. Only
    ''' one or two leading letters are read as the column, and the rest must convert with CInt. An
    ''' empty value makes ExcelOpen close the file without writing.
    ''' </summary>
    Property TopCellName As String
    ''' <summary>
    ''' Set sPath, SheetName and TopCellName before calling. The book is saved only on the paths
    ''' that write a table, and it is closed and Excel is quit on all three end paths.
    ''' </summary>
    Public Sub ExcelOpen()
        Dim exApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim exBooks As Microsoft.Office.Interop.Excel.Workbooks = Nothing
        Dim exBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets = Nothing
        ' Assigned only when a sheet has to be added, which is why only the new-sheet cleanup
        ' branch releases it.
        Dim exSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim exCells As Microsoft.Office.Interop.Excel.Range = Nothing
        ' Excelの起動 
        exApp = New Microsoft.Office.Interop.Excel.Application
        ' 警告を表示する 
        exApp.DisplayAlerts = True
        ' 
        exBooks = exApp.Workbooks
        ' 開くファイルを指定 
        exBook = exBooks.Open(sPath)
        ' 全てのシートを取り出す 
        exSheets = exBook.Sheets
        ' Set to 1 by both parse branches, but that value is overwritten with 0 before it is read.
        Dim flgWrite As Integer = 0  'エクセルに書き込むか確認
        Dim iCnt As Integer
        'x座標の最左の文字
        Dim sCol1 As String
        'x-top
        Dim sTopCell As String
        'xを抽出
        Dim sL2 As String
        'yを抽出
        Dim sR1 As String
        'セル名の文字数
        Dim iLen As Integer
        'エクセルの文字用のリストを作成

        Dim sAlphabet As String = "abcdefghijklmnopqrstuvwxyz"
        ' Ends as the one-based column number of the top cell. For two-letter columns, iPos1 and
        ' iPos2 hold the alphabet positions of the first and second letters.
        Dim iPos As Integer
        Dim iPos1 As Integer
        Dim iPos2 As Integer
        '抽出した座標の数字格納
        Dim iTotalNumY As Integer
        ' The second character decides the column width: a digit means a one-letter column such as
        ' "C5", and a letter means a two-letter column such as "AB12".
        sTopCell = TopCellName
        ' An empty string writes nothing; the Else at the end closes the workbook and quits Excel.
        If sTopCell <> "" Then
            '左2文字を抽出
            sL2 = Left(sTopCell, 2)
            ' For "C5", sL2 is "C5" and sR1 is "5". For "AB12", sL2 is "AB" and sR1 is "B".
            sR1 = Right(sL2, 1)
            'y座標が数字かを判定
            If Char.IsLetter(sR1) = False Then
                ' 文字列の長さを求める
                iLen = Len(sTopCell)
                '最左のカラム1文字を抽出
                sCol1 = Left(sL2, 1)
                'アルファベット一文字がリスト上の何番目か
                iPos = InStr(1, sAlphabet, sCol1, CompareMethod.Text)
                'y座標数字をint型に
                iTotalNumY = CInt(Right(sTopCell, iLen - 1))
                ' For "C5", InStr finds "C" at position 3 and Right("C5", 1) gives 5, so iPos = 3
                ' and iTotalNumY = 5. The Text comparison ignores case, so "c5" gives the same
                ' result.
                flgWrite = 1

            ElseIf Char.IsLetter(sR1) = True Then
                ' 文字列の長さを求める
                iLen = Len(sTopCell)
                '最左のカラム1文字を抽出
                sCol1 = Left(sL2, 1)
                'Y座標文字を取得
                sR1 = Right(sL2, 1)
                'アルファベット一文字がリスト上の何番目か
                iPos1 = InStr(1, sAlphabet, sCol1, CompareMethod.Text)
                'アルファベット一文字がリスト上の何番目か
                iPos2 = InStr(1, sAlphabet, sR1, CompareMethod.Text)
                ' xlist上の順番を計算(iPos)
                iPos = iPos1 * 26 + iPos2
                'y座標数字をint型に
                iTotalNumY = CInt(Right(sTopCell, iLen - 2))
                ' For "AB12", iPos1 = 1 and iPos2 = 2 give iPos = 1 * 26 + 2 = 28, which is column
                ' AB's number. Right("AB12", 2) gives 12 for iTotalNumY.
                flgWrite = 1

            End If
            'iTotalNumYから表の高さを引く
            Dim iHairetsuHeight As Integer
            ' Counting the header as row 1, a type-1 table puts its single total row at
            ' iHairetsuHeight - 1, and other types end at iHairetsuHeight. The value comes from
            ' the upper bound of Hairetsu.stTable.Rows and is one lower when sHyouName is set.
            ' With an upper bound of 10, type 1 gives 11 unnamed and 10 named, and other types
            ' give 10 unnamed and 9 named.
            If Hairetsu.iHyouType = 1 Then
                If Hairetsu.sHyouName = "" Then
                    iHairetsuHeight = UBound(Hairetsu.stTable.Rows) + 1
                Else
                    iHairetsuHeight = UBound(Hairetsu.stTable.Rows)
                End If
            Else
                If Hairetsu.sHyouName = "" Then
                    iHairetsuHeight = UBound(Hairetsu.stTable.Rows)
                Else
                    iHairetsuHeight = UBound(Hairetsu.stTable.Rows) - 1
                End If
            End If

            ' From here on flgWrite is only a flag. A value of 3 means the named sheet was found
            ' and written; anything else makes the code add the sheet and picks the cleanup branch
            ' for a new sheet.
            flgWrite = 0

            ' Sheet names are unique within a workbook, so at most one sheet matches. The loop
            ' variable is released after its check whether it matched or not.
            For Each exSheet1 As Microsoft.Office.Interop.Excel.Worksheet In exSheets

                If exSheet1.Name = SheetName Then
                    'シート名が指定シート名と同じかどうか判定
                    exCells = exSheet1.Cells
                    ' The one-based column and row become offsets, so that 1 + iPos and 1 +
                    ' iTotalNumY land on the top cell itself. For "C5", iPos 2 and iTotalNumY 4
                    ' make Cells(5, 3), which is C5.
                    iPos = iPos - 1
                    iTotalNumY = iTotalNumY - 1
                    ' Relative to the top cell, column 1 holds the running number, columns 2 and 3
                    ' the base and height, and column 4 the formula text for type 1 or the doubled
                    ' area otherwise. Column 5 holds the area and is used by type 1 only.
                    With exCells
                        '表の始点まで移動し書き込み＆幅の設定
                        '左上を(1,1)セルとして指定
                        .Range(.Cells.Columns(1 + iPos), .Cells.Columns(1 + iPos)).EntireColumn.ColumnWidth = 5
                        ' Widths are set on whole sheet columns, so they also change any other
                        ' content in those columns.
                        .Range(.Cells.Columns(2 + iPos), .Cells.Columns(2 + iPos)).EntireColumn.ColumnWidth = 10
                        .Range(.Cells.Columns(3 + iPos), .Cells.Columns(3 + iPos)).EntireColumn.ColumnWidth = 10
                        ' Type 1 has five columns, with the wide fourth column holding formula
                        ' text. Every other type has four columns.
                        If Hairetsu.iHyouType = 1 Then
                            '高度まで表表示
                            .Range(.Cells.Columns(4 + iPos), .Cells.Columns(4 + iPos)).EntireColumn.ColumnWidth = 30
                            .Range(.Cells.Columns(5 + iPos), .Cells.Columns(5 + iPos)).EntireColumn.ColumnWidth = 12


                        Else
                            '倍面積までの表示
                            .Range(.Cells.Columns(4 + iPos), .Cells.Columns(4 + iPos)).EntireColumn.ColumnWidth = 12
                        End If
                        '========罫線作成===========
                        '高度まで表示
                        If Hairetsu.iHyouType = 1 Then
                            ' Borders run from the header to the single total row, five columns
                            ' wide, for type 1. For other types they run to offset
                            ' iHairetsuHeight, four columns wide, covering both total rows.
                            .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                        Else
                            '倍面積まで
                            .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 4 + iPos)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                        End If
                        '=========表の内容作成============
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft   '左寄せ
                        ' Alignment, indent and shrink settings always span five columns down to
                        ' offset iHairetsuHeight, whatever the table type.
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).IndentLevel = 1   '左から一文字空欄
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).ShrinkToFit = False   '縮小して全体を表示しない
                        ' Formats start one row below the header, so the header text keeps its
                        ' existing format.
                        .Range(.Cells(2 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 1 + iPos)).NumberFormatLocal = "0"   '整数で表示する
                        '少数点設定
                        If Hairetsu.iDecimal = 0 Then
                            ' Columns 2 and 3 get 0, 1, 2, 2, 2, 3 and 3 decimals for iDecimal 0
                            ' to 6. Any other value gives whole numbers.
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0"    '少数点以下0桁
                        ElseIf Hairetsu.iDecimal = 1 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.0"    '少数点以下1桁
                        ElseIf Hairetsu.iDecimal = 2 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                        ElseIf Hairetsu.iDecimal = 3 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                        ElseIf Hairetsu.iDecimal = 4 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                        ElseIf Hairetsu.iDecimal = 5 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                        ElseIf Hairetsu.iDecimal = 6 Then
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                        Else
                            .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0"    '整数
                        End If

                        ' Columns 4 and 5 take as many decimals as iDecimal for values 0 to 6, so
                        ' 4 gives "0.0000". Any other value gives whole numbers.
                        If Hairetsu.iDecimal = 0 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0"    '少数点以下0桁
                        ElseIf Hairetsu.iDecimal = 1 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.0"    '少数点以下1桁
                        ElseIf Hairetsu.iDecimal = 2 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                        ElseIf Hairetsu.iDecimal = 3 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                        ElseIf Hairetsu.iDecimal = 4 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.0000"    '少数点以下4桁
                        ElseIf Hairetsu.iDecimal = 5 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.00000"    '少数点以下5桁
                        ElseIf Hairetsu.iDecimal = 6 Then
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.000000"    '少数点以下6桁
                        Else
                            .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0"    '整数
                        End If
                        '=====表の結合と結合の解除========
                        If Hairetsu.iHyouType = 1 Then
                            '結合と解除
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).Merge()
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).UnMerge()
                        ElseIf Hairetsu.iHyouType = 0 Then
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iPos)).Merge()
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iPos)).UnMerge()
                            .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).Merge()
                            .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).UnMerge()
                        End If
                        '=====見出しの作成=====
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(1 + iTotalNumY, 1 + iPos)).Value = "番号"
                        ' The header texts are written as literals. Matching labels appear in the
                        ' other two table-building blocks.
                        .Range(.Cells(1 + iTotalNumY, 2 + iPos), .Cells(1 + iTotalNumY, 2 + iPos)).Value = "底辺(m)"
                        .Range(.Cells(1 + iTotalNumY, 3 + iPos), .Cells(1 + iTotalNumY, 3 + iPos)).Value = "高さ(m)"
                        ' Only the fourth header depends on the type, plus a fifth header for type
                        ' 1.
                        If Hairetsu.iHyouType = 1 Then
                            .Range(.Cells(1 + iTotalNumY, 4 + iPos), .Cells(1 + iTotalNumY, 4 + iPos)).Value = "計算式(m)" '高度まで
                            .Range(.Cells(1 + iTotalNumY, 5 + iPos), .Cells(1 + iTotalNumY, 5 + iPos)).Value = "面積(㎡)"

                        Else
                            .Range(.Cells(1 + iTotalNumY, 4 + iPos), .Cells(1 + iTotalNumY, 4 + iPos)).Value = "倍面積(㎡)" '倍面積まで
                        End If

                        ' Writes one row for each stTriAngle element at offset 2 + iCnt, numbered
                        ' from 1. stTriOutput is read with the same index, so it needs at least as
                        ' many elements. Base and height are divided by 1000, so a stored 2500
                        ' appears as 2.5 under the (m) headers.
                        For iCnt = 0 To UBound(Hairetsu.stTriAngle)
                            .Range(.Cells(2 + iCnt + iTotalNumY, 1 + iPos), .Cells(2 + iCnt + iTotalNumY, 1 + iPos)).Value = iCnt + 1
                            .Range(.Cells(2 + iCnt + iTotalNumY, 2 + iPos), .Cells(2 + iCnt + iTotalNumY, 2 + iPos)).Value = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                            .Range(.Cells(2 + iCnt + iTotalNumY, 3 + iPos), .Cells(2 + iCnt + iTotalNumY, 3 + iPos)).Value = Hairetsu.stTriAngle(iCnt).height / 1000
                            If Hairetsu.iHyouType = 1 Then
                                '=====高度までの場合の出力=====
                                .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iPos), .Cells(2 + iCnt + iTotalNumY, 4 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Calcul
                                .Range(.Cells(2 + iCnt + iTotalNumY, 5 + iPos), .Cells(2 + iCnt + iTotalNumY, 5 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Squar
                            Else
                                '=====倍面積までの場合の出力=====
                                .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iPos), .Cells(2 + iCnt + iTotalNumY, 4 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Squar
                            End If
                        Next
                        '========合計があればそれを入力========

                        If Hairetsu.iHyouType = 1 Then
                            ' Type 1 writes its label and SqrSumOutPut in columns 1 and 5 of
                            ' offset iHairetsuHeight - 1. Type 0 puts SqrSumOutPut in column 4 of
                            ' that row and SqrSumOutPut2 in column 4 of the next. Any other type
                            ' gets no total rows, although the rows were bordered and formatted.
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos)).Value = "合計"
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos)).Value = Hairetsu.SqrSumOutPut
                        ElseIf Hairetsu.iHyouType = 0 Then
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos)).Value = "合計（S）"
                            .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).Value = Hairetsu.SqrSumOutPut
                            .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 1 + iPos)).Value = "面積（S/2）"
                            .Range(.Cells(iHairetsuHeight + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 4 + iPos)).Value = Hairetsu.SqrSumOutPut2
                        End If

                        ' The completion message is shown while the With block is still open,
                        ' before exBook.Save is called.
                        MessageBox.Show("書き出しが完了しました。", "確認")

                    End With
                    ' This marker is read after the loop, both to skip adding a sheet and to
                    ' choose the cleanup branch.
                    flgWrite = 3
                    ' Saves into the file at sPath right after the matching sheet is written,
                    ' while the loop is still running.
                    exBook.Save()
                End If
                ReleaseComObject(exSheet1)
            Next
            '指定したシートがない場合追加
            If flgWrite <> 3 Then

                ' Reached when no sheet matched. Sheets.Add uses Excel's default placement, and
                ' the rename lets a later call with the same SheetName find this sheet instead of
                ' adding another.
                exSheet = exSheets.Add
                exSheet.Name = SheetName
                '指定するセルを宣言
                exCells = exSheet.Cells
                ' Same offset conversion as for an existing sheet, so "C5" again gives Cells(5,
                ' 3).
                iPos = iPos - 1
                iTotalNumY = iTotalNumY - 1
                '表を書き込む
                With exCells
                    ' This block repeats the existing-sheet layout cell for cell. Any change to
                    ' the table layout needs to be made here, in the block above, and in ExcelNew.
                    .Range(.Cells.Columns(1 + iPos), .Cells.Columns(1 + iPos)).EntireColumn.ColumnWidth = 5
                    .Range(.Cells.Columns(2 + iPos), .Cells.Columns(2 + iPos)).EntireColumn.ColumnWidth = 10
                    .Range(.Cells.Columns(3 + iPos), .Cells.Columns(3 + iPos)).EntireColumn.ColumnWidth = 10
                    If Hairetsu.iHyouType = 1 Then
                        '高度まで表表示
                        .Range(.Cells.Columns(4 + iPos), .Cells.Columns(4 + iPos)).EntireColumn.ColumnWidth = 30
                        .Range(.Cells.Columns(5 + iPos), .Cells.Columns(5 + iPos)).EntireColumn.ColumnWidth = 12


                    Else
                        '倍面積までの表示
                        .Range(.Cells.Columns(4 + iPos), .Cells.Columns(4 + iPos)).EntireColumn.ColumnWidth = 12

                    End If
                    '====罫線作成====
                    If Hairetsu.iHyouType = 1 Then
                        ' Type 1 is bordered through its single total row in five columns; other
                        ' types through offset iHairetsuHeight in four columns.
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    Else
                        '倍面積まで
                        .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 4 + iPos)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
                    End If
                    '=====表の内容作成============
                    .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft   '左寄せ
                    ' Like the existing-sheet block, these settings span five columns, whatever
                    ' the type.
                    .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).IndentLevel = 1   '左から一文字空欄
                    .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).ShrinkToFit = False   '縮小して全体を表示しない
                    .Range(.Cells(2 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 1 + iPos)).NumberFormatLocal = "0"   '整数で表示
                    '少数点設定
                    If Hairetsu.iDecimal = 0 Then
                        ' Columns 2 and 3 use the same iDecimal mapping as the existing-sheet
                        ' block: 0, 1, 2, 2, 2, 3, 3 decimals, otherwise whole numbers.
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0"    '少数点以下0桁
                    ElseIf Hairetsu.iDecimal = 1 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.0"    '少数点以下1桁
                    ElseIf Hairetsu.iDecimal = 2 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                    ElseIf Hairetsu.iDecimal = 3 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                    ElseIf Hairetsu.iDecimal = 4 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                    ElseIf Hairetsu.iDecimal = 5 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                    ElseIf Hairetsu.iDecimal = 6 Then
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                    Else
                        .Range(.Cells(2 + iTotalNumY, 2 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).NumberFormatLocal = "0"    '整数
                    End If

                    If Hairetsu.iDecimal = 0 Then
                        ' Columns 4 and 5 take iDecimal decimals for 0 to 6, otherwise whole
                        ' numbers.
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0"    '少数点以下0桁
                    ElseIf Hairetsu.iDecimal = 1 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.0"    '少数点以下1桁
                    ElseIf Hairetsu.iDecimal = 2 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.00"    '少数点以下2桁
                    ElseIf Hairetsu.iDecimal = 3 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.000"    '少数点以下3桁
                    ElseIf Hairetsu.iDecimal = 4 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.0000"    '少数点以下4桁
                    ElseIf Hairetsu.iDecimal = 5 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.00000"    '少数点以下5桁
                    ElseIf Hairetsu.iDecimal = 6 Then
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0.000000"    '少数点以下6桁
                    Else
                        .Range(.Cells(2 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 5 + iPos)).NumberFormatLocal = "0"    '整数
                    End If
                    If Hairetsu.iHyouType = 1 Then
                        ' Applied to the total row or rows only, whose positions depend on the
                        ' type.
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).Merge()
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).UnMerge()
                    ElseIf Hairetsu.iHyouType = 0 Then
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iPos)).Merge()
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iPos)).UnMerge()
                        .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).Merge()
                        .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 3 + iPos)).UnMerge()
                    End If
                    ' The header row is at offset 1 + iTotalNumY, which is the top cell's own row.
                    .Range(.Cells(1 + iTotalNumY, 1 + iPos), .Cells(1 + iTotalNumY, 1 + iPos)).Value = "番号"
                    .Range(.Cells(1 + iTotalNumY, 2 + iPos), .Cells(1 + iTotalNumY, 2 + iPos)).Value = "底辺(m)"
                    .Range(.Cells(1 + iTotalNumY, 3 + iPos), .Cells(1 + iTotalNumY, 3 + iPos)).Value = "高さ(m)"
                    If Hairetsu.iHyouType = 1 Then
                        .Range(.Cells(1 + iTotalNumY, 4 + iPos), .Cells(1 + iTotalNumY, 4 + iPos)).Value = "計算式(m)" '高度まで
                        .Range(.Cells(1 + iTotalNumY, 5 + iPos), .Cells(1 + iTotalNumY, 5 + iPos)).Value = "面積(㎡)"

                    Else
                        .Range(.Cells(1 + iTotalNumY, 4 + iPos), .Cells(1 + iTotalNumY, 4 + iPos)).Value = "倍面積(㎡)" '倍面積まで
                    End If
                    '表の中身を作る
                    For iCnt = 0 To UBound(Hairetsu.stTriAngle)
                        ' stTriOutput is indexed in step with stTriAngle here as well, and base
                        ' and height are again divided by 1000.
                        .Range(.Cells(2 + iCnt + iTotalNumY, 1 + iPos), .Cells(2 + iCnt + iTotalNumY, 1 + iPos)).Value = iCnt + 1
                        .Range(.Cells(2 + iCnt + iTotalNumY, 2 + iPos), .Cells(2 + iCnt + iTotalNumY, 2 + iPos)).Value = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                        .Range(.Cells(2 + iCnt + iTotalNumY, 3 + iPos), .Cells(2 + iCnt + iTotalNumY, 3 + iPos)).Value = Hairetsu.stTriAngle(iCnt).height / 1000
                        If Hairetsu.iHyouType = 1 Then
                            '=====高度までの場合=====
                            .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iPos), .Cells(2 + iCnt + iTotalNumY, 4 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Calcul
                            .Range(.Cells(2 + iCnt + iTotalNumY, 5 + iPos), .Cells(2 + iCnt + iTotalNumY, 5 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Squar
                        Else
                            '=====倍面積までの場合=====
                            .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iPos), .Cells(2 + iCnt + iTotalNumY, 4 + iPos)).Value = Hairetsu.stTriOutput(iCnt).Squar

                        End If


                    Next

                    If Hairetsu.iHyouType = 1 Then
                        ' Total rows follow the same type rule as in the existing-sheet block, and
                        ' other types get none.
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos)).Value = "合計"
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iPos)).Value = Hairetsu.SqrSumOutPut
                    ElseIf Hairetsu.iHyouType = 0 Then
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iPos)).Value = "合計（S）"
                        .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iPos)).Value = Hairetsu.SqrSumOutPut
                        .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 1 + iPos)).Value = "面積（S/2）"
                        .Range(.Cells(iHairetsuHeight + iTotalNumY, 4 + iPos), .Cells(iHairetsuHeight + iTotalNumY, 4 + iPos)).Value = Hairetsu.SqrSumOutPut2
                    End If

                    ' As above, the message comes before the save call.
                    MessageBox.Show("書き出しが完了しました。", "確認")
                End With


                ' The added sheet is saved into sPath. flgWrite is still 0 here, so the cleanup
                ' takes the branch that also releases exSheet.
                exBook.Save()
            End If
            ' 後始末 
            If flgWrite = 3 Then
                '書き込み後の既存の場合
                ReleaseComObject(exCells)
                ' exSheet is not released here because it was never assigned on this path, and the
                ' written sheet was already released inside the loop. exCells came from that sheet
                ' and is released just before this.
                ReleaseComObject(exSheets)
                ' Close(False) loses no table data here, because the book was saved just before.
                exBook.Close(False)
                ReleaseComObject(exBook)
                ReleaseComObject(exBooks)
                ' Quit is called while the Application reference is still held; it is released
                ' only after that.
                exApp.Quit()
                ReleaseComObject(exApp)
            Else
                '書き込み後の新規の場合
                ReleaseComObject(exCells)
                ' exSheet holds the sheet added by Sheets.Add.
                ReleaseComObject(exSheet)
                ReleaseComObject(exSheets)
                exBook.Close(False)
                ReleaseComObject(exBook)
                ReleaseComObject(exBooks)
                exApp.Quit()
                ReleaseComObject(exApp)
            End If
        Else
            ' Nothing is written, so the workbook is closed unsaved and Excel is quit.
            ReleaseComObject(exSheets)
            ' This branch never assigned exCells or exSheet, so only the book-level and
            ' application objects are released.
            exBook.Close(False)
            ReleaseComObject(exBook)
            ReleaseComObject(exBooks)
            exApp.Quit()
            ReleaseComObject(exApp)
        End If
    End Sub

    ''' <summary>
    ''' Builds the table in a fresh workbook with the same layout rules as ExcelOpen, then asks
    ''' where to save it. The book is closed unsaved afterwards whether or not a file was written.
    ''' </summary>
    Public Sub ExcelNew()
        '形式
        '[書類名（数量概算書など）][書類ID]
        '[名前]      [工場]
        '[種別]      [寸法]
        Dim exApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim exBooks As Microsoft.Office.Interop.Excel.Workbooks = Nothing
        Dim exBook As Microsoft.Office.Interop.Excel.Workbook
        Dim exSheets As Microsoft.Office.Interop.Excel.Sheets = Nothing
        Dim exCells As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim exSheet As Microsoft.Office.Interop.Excel.Worksheet
        ' Both offsets stay 0, so 1 + offset always gives column A and row 1, and the table starts
        ' at A1.
        Dim iTotalNumX As Integer = 0  'x座標が何番目の文字か
        Dim iTotalNumY As Integer = 0  'y座標が何番目の文字か
        ' Excelの起動
        exApp = New Microsoft.Office.Interop.Excel.Application
        ' 警告を表示する
        exApp.DisplayAlerts = True
        ' ブックの一覧
        exBooks = exApp.Workbooks
        '新規作成
        exBook = exBooks.Add
        ' 全てのシートを取り出す 
        exSheets = exBook.Sheets
        '新規のシートを作る
        exSheet = exSheets.Add
        'シート名
        exSheet.Name = "求積表"
        '指定の書き込みをするシートを宣言
        exCells = exSheet.Cells

        '高度or倍面積表の設定

        '表作成
        'エクセル表の高さを計算
        Dim iHairetsuHeight As Integer
        ' Same height rule as in ExcelOpen. With an upper bound of 10, type 1 gives 11 or 10, and
        ' other types give 10 or 9, depending on whether sHyouName is empty.
        If Hairetsu.iHyouType = 1 Then
            If Hairetsu.sHyouName = "" Then
                iHairetsuHeight = UBound(Hairetsu.stTable.Rows) + 1
            Else
                iHairetsuHeight = UBound(Hairetsu.stTable.Rows)
            End If
        Else
            If Hairetsu.sHyouName = "" Then
                iHairetsuHeight = UBound(Hairetsu.stTable.Rows)
            Else
                iHairetsuHeight = UBound(Hairetsu.stTable.Rows) - 1
            End If
        End If


        '表の左上を指定
        With exCells
            '表の始点まで移動し書き込み＆幅の設定
            '左上を(1,1)セルとして指定する
            .Range(.Cells.Columns(1 + iTotalNumX), .Cells.Columns(1 + iTotalNumX)).EntireColumn.ColumnWidth = 5
            ' The widths for columns A to C are 5, 10 and 10. Column D is 30 for type 1 and 12
            ' otherwise, and column E is 12 for type 1 only.
            .Range(.Cells.Columns(2 + iTotalNumX), .Cells.Columns(2 + iTotalNumX)).EntireColumn.ColumnWidth = 10
            .Range(.Cells.Columns(3 + iTotalNumX), .Cells.Columns(3 + iTotalNumX)).EntireColumn.ColumnWidth = 10
            If Hairetsu.iHyouType = 1 Then
                '高度まで表表示
                .Range(.Cells.Columns(4 + iTotalNumX), .Cells.Columns(4 + iTotalNumX)).EntireColumn.ColumnWidth = 30
                .Range(.Cells.Columns(5 + iTotalNumX), .Cells.Columns(5 + iTotalNumX)).EntireColumn.ColumnWidth = 12


            Else
                '倍面積までの表示
                .Range(.Cells.Columns(4 + iTotalNumX), .Cells.Columns(4 + iTotalNumX)).EntireColumn.ColumnWidth = 12

            End If
            '========罫線作成============
            If Hairetsu.iHyouType = 1 Then
                ' With zero offsets, a type-1 table with iHairetsuHeight 11 is bordered from A1 to
                ' E10.
                .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iTotalNumX)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            Else
                '倍面積まで
                .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 4 + iTotalNumX)).Borders.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
            End If
            '=========表の内容作成============
            .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft   '左寄せ
            ' These settings cover columns A to E for every type.
            .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).IndentLevel = 1   '左から一文字空欄
            .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).ShrinkToFit = False   '縮小して全体を表示しない
            .Range(.Cells(2 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 1 + iTotalNumX)).NumberFormatLocal = "0"   '整数で表示
            '少数点設定
            If Hairetsu.iDecimal = 0 Then
                ' The iDecimal mapping for columns B and C matches ExcelOpen: 0, 1, 2, 2, 2, 3, 3
                ' decimals, otherwise whole numbers.
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0"    '少数点以下0桁
            ElseIf Hairetsu.iDecimal = 1 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.0"    '少数点以下1桁
            ElseIf Hairetsu.iDecimal = 2 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.00"    '少数点以下2桁
            ElseIf Hairetsu.iDecimal = 3 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.00"    '少数点以下2桁
            ElseIf Hairetsu.iDecimal = 4 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.00"    '少数点以下2桁
            ElseIf Hairetsu.iDecimal = 5 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.000"    '少数点以下3桁
            ElseIf Hairetsu.iDecimal = 6 Then
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0.000"    '少数点以下3桁
            Else
                .Range(.Cells(2 + iTotalNumY, 2 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).NumberFormatLocal = "0"    '整数
            End If

            If Hairetsu.iDecimal = 0 Then
                ' Columns D and E take iDecimal decimals for values 0 to 6, otherwise whole
                ' numbers.
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0"    '少数点以下0桁
            ElseIf Hairetsu.iDecimal = 1 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.0"    '少数点以下1桁
            ElseIf Hairetsu.iDecimal = 2 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.00"    '少数点以下2桁
            ElseIf Hairetsu.iDecimal = 3 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.000"    '少数点以下3桁
            ElseIf Hairetsu.iDecimal = 4 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.0000"    '少数点以下4桁
            ElseIf Hairetsu.iDecimal = 5 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.00000"    '少数点以下5桁
            ElseIf Hairetsu.iDecimal = 6 Then
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0.000000"    '少数点以下6桁
            Else
                .Range(.Cells(2 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 5 + iTotalNumX)).NumberFormatLocal = "0"    '整数
            End If
            '================表の結合と解除=============
            If Hairetsu.iHyouType = 1 Then
                ' Only the total row or rows are touched, at the same offsets as in ExcelOpen.
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iTotalNumX)).Merge()
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iTotalNumX)).UnMerge()
            ElseIf Hairetsu.iHyouType = 0 Then
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iTotalNumX)).Merge()
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 3 + iTotalNumX)).UnMerge()
                .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).Merge()
                .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 3 + iTotalNumX)).UnMerge()
            End If
            '見出しの作成
            .Range(.Cells(1 + iTotalNumY, 1 + iTotalNumX), .Cells(1 + iTotalNumY, 1 + iTotalNumX)).Value = "番号"
            ' The headers go in row 1, from column A onward.
            .Range(.Cells(1 + iTotalNumY, 2 + iTotalNumX), .Cells(1 + iTotalNumY, 2 + iTotalNumX)).Value = "底辺(m)"
            .Range(.Cells(1 + iTotalNumY, 3 + iTotalNumX), .Cells(1 + iTotalNumY, 3 + iTotalNumX)).Value = "高さ(m)"
            If Hairetsu.iHyouType = 1 Then
                .Range(.Cells(1 + iTotalNumY, 4 + iTotalNumX), .Cells(1 + iTotalNumY, 4 + iTotalNumX)).Value = "計算式(m)" '高度まで
                .Range(.Cells(1 + iTotalNumY, 5 + iTotalNumX), .Cells(1 + iTotalNumY, 5 + iTotalNumX)).Value = "面積(㎡)"

            Else
                .Range(.Cells(1 + iTotalNumY, 4 + iTotalNumX), .Cells(1 + iTotalNumY, 4 + iTotalNumX)).Value = "倍面積(㎡)" '倍面積まで
            End If


            '=========表の内容作成============
            For iCnt As Integer = 0 To UBound(Hairetsu.stTriAngle)
                ' Data starts in row 2, so element iCnt lands in row iCnt + 2, and stTriOutput
                ' must cover the same indexes as stTriAngle.
                .Range(.Cells(2 + iCnt + iTotalNumY, 1 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 1 + iTotalNumX)).Value = iCnt + 1
                .Range(.Cells(2 + iCnt + iTotalNumY, 2 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 2 + iTotalNumX)).Value = Hairetsu.stTriAngle(iCnt).BaseLng / 1000
                .Range(.Cells(2 + iCnt + iTotalNumY, 3 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 3 + iTotalNumX)).Value = Hairetsu.stTriAngle(iCnt).height / 1000
                If Hairetsu.iHyouType = 1 Then
                    '=====高度までの表示=====
                    .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 4 + iTotalNumX)).Value = Hairetsu.stTriOutput(iCnt).Calcul
                    .Range(.Cells(2 + iCnt + iTotalNumY, 5 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 5 + iTotalNumX)).Value = Hairetsu.stTriOutput(iCnt).Squar
                Else
                    '=====倍面積までの表示=====
                    .Range(.Cells(2 + iCnt + iTotalNumY, 4 + iTotalNumX), .Cells(2 + iCnt + iTotalNumY, 4 + iTotalNumX)).Value = Hairetsu.stTriOutput(iCnt).Squar

                End If
            Next
            '==========表の下の合計を指定=========
            If Hairetsu.iHyouType = 1 Then
                ' With iHairetsuHeight 11, the type-1 total lands in row 10. For type 0 with
                ' height 10, the two totals land in rows 9 and 10.
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX)).Value = "合計"
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 5 + iTotalNumX)).Value = Hairetsu.SqrSumOutPut
            ElseIf Hairetsu.iHyouType = 0 Then

                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 1 + iTotalNumX)).Value = "合計（S）"
                .Range(.Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight - 1 + iTotalNumY, 4 + iTotalNumX)).Value = Hairetsu.SqrSumOutPut
                .Range(.Cells(iHairetsuHeight + iTotalNumY, 1 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 1 + iTotalNumX)).Value = "面積（S/2）"
                .Range(.Cells(iHairetsuHeight + iTotalNumY, 4 + iTotalNumX), .Cells(iHairetsuHeight + iTotalNumY, 4 + iTotalNumX)).Value = Hairetsu.SqrSumOutPut2
            End If

            ' The message reports that the sheet has been filled; saving has not happened yet at
            ' this point.
            MessageBox.Show("書き出しが完了しました。", "確認")
        End With
        ' 後始末
        ReleaseComObject(exCells)
        ' Sheet-level objects are released before the dialog, so only exBook, exBooks and exApp
        ' stay in use for saving and shutdown.
        ReleaseComObject(exSheet)
        ReleaseComObject(exSheets)
        'ダイヤログ
        On Error GoTo Err0
        '名前を付けて保存ダイアログ
        If Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' SaveAs writes to the path picked in the dialog. Any error raised here jumps to Err0
            ' through the On Error handler set above.
            exBook.SaveAs(Form1.SaveFileDialog1.FileName)
        ElseIf Form1.SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' A cancelled dialog is shown once more, and a file chosen there is saved.
            exBook.SaveAs(Form1.SaveFileDialog1.FileName)
        Else
            ' Reached only when both dialogs are cancelled. Err.Number is then still 0, so Err0
            ' shows no second message.
            MessageBox.Show("データは保存されませんでした。", "注意")

        End If

' This is reached both after the dialog and through On Error after any failure in the save step.
' A failure is told to the user. Either way the workbook is then closed without saving and Excel
' is quit.
Err0:
        ' Err.Number stays 0 on the normal path, so the error message appears only when the save
        ' step raised an error.
        If Err.Number <> 0 Then
            MessageBox.Show("データは保存されませんでした。" + vbCrLf + Err.Description, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' Close(False) keeps whatever SaveAs already wrote and discards the book when no file was
        ' chosen.
        exBook.Close(False)
        ReleaseComObject(exBook)
        ReleaseComObject(exBooks)
        ' Quit comes before the final release of the Application reference, as in ExcelOpen.
        exApp.Quit()
        ReleaseComObject(exApp)


    End Sub


End Class
