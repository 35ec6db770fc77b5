' Stand-in for Excel, which can't run here: the members of Excel's interop assembly that
' ExcelWork calls, keeping the workbook in memory. Save and SaveAs write it as plain text at its
' path, a line per sheet (name), per column width (sheet, column, width) and per used cell (sheet,
' address, value, number format), and Workbooks.Open reads that form back. On Windows the real
' Office interop reference takes its place.
Imports System.Globalization
Imports System.IO

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum Constants
        xlLeft = -4131
    End Enum

    Public Class Application
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        ''' <summary>
        ''' This does nothing here, whereas Excel's Quit ends the Excel application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Public Function Add() As Workbook
            Dim book As New Workbook
            book.Sheets.Add()
            Return book
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook With {.FullName = Filename}
            For Each sLine As String In File.ReadAllLines(Filename)
                Dim s() As String = sLine.Split(ControlChars.Tab)
                If s.Length = 1 Then
                    book.Sheets.Items.Add(New Worksheet With {.Name = s(0)})
                ElseIf s.Length = 3 Then
                    CType(book.Sheets(s(0)), Worksheet).ColumnWidths(s(1)) = Double.Parse(s(2), CultureInfo.InvariantCulture)
                Else
                    Dim cell As Cell = CType(book.Sheets(s(0)), Worksheet).CellAt(s(1))
                    Dim dValue As Double
                    ' Any stored value that parses as a number comes back as a Double, so text
                    ' "12" reads back as 12.0. An Excel workbook keeps text cells as text.
                    If Double.TryParse(s(2), NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then
                        cell.Value = dValue
                    ElseIf s(2) <> "" Then
                        cell.Value = s(2)
                    End If
                    cell.NumberFormat = s(3)
                End If
            Next
            Return book
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets
        Friend FullName As String

        Public Sub Save()
            Dim lines As New List(Of String)
            For Each sheet As Worksheet In Sheets
                lines.Add(sheet.Name)
                For Each width In sheet.ColumnWidths
                    lines.Add(String.Join(ControlChars.Tab, sheet.Name, width.Key, width.Value.ToString(CultureInfo.InvariantCulture)))
                Next
                For Each cell In sheet.UsedCells
                    lines.Add(String.Join(ControlChars.Tab, sheet.Name, cell.Key, Convert.ToString(cell.Value.Value, CultureInfo.InvariantCulture), cell.Value.NumberFormat))
                Next
            Next
            File.WriteAllLines(FullName, lines)
        End Sub

        Public Sub SaveAs(ByVal Filename As Object)
            FullName = CStr(Filename)
            Save()
        End Sub

        ' Closing drops the workbook; only Save and SaveAs write it.
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Worksheet)

        ''' <summary>A sheet by name, or by its 1-based position.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    ' Names are matched case-sensitively, and a missing name throws
                    ' InvalidOperationException from First. Excel matches sheet names without
                    ' regard to case and raises a COM error.
                    Return Items.First(Function(sheet) sheet.Name = CStr(Index))
                End If
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Adds a sheet before the active one, which here is always the first.</summary>
        Public Function Add() As Object
            Dim sheet As New Worksheet With {.Name = "Sheet" & (Items.Count + 1)}
            Items.Insert(0, sheet)
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Public Property Name As String
        Friend ReadOnly UsedCells As New Dictionary(Of String, Cell)
        Friend ReadOnly ColumnWidths As New Dictionary(Of String, Double)
        Friend ReadOnly MergedAreas As New List(Of String)

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        Friend Function CellAt(ByVal address As String) As Cell
            If Not UsedCells.ContainsKey(address) Then
                UsedCells(address) = New Cell
            End If
            Return UsedCells(address)
        End Function
    End Class

    Friend Class Cell
        Public Value As Object
        Public NumberFormat As String = "General"
        Public LineStyle As XlLineStyle
    End Class

    Public Class Range
        Private ReadOnly Sheet As Worksheet
        Private ReadOnly Row1, Column1, Row2, Column2 As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal column1 As Integer, ByVal row2 As Integer, ByVal column2 As Integer)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Column1 = column1
            Me.Row2 = row2
            Me.Column2 = column2
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The cell at RowIndex and ColumnIndex, counted from this range's top-left as 1.</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(Sheet, Row1 + RowIndex - 1, Column1 + ColumnIndex - 1, Row1 + RowIndex - 1, Column1 + ColumnIndex - 1)
            End Get
        End Property

        Public ReadOnly Property Columns(ByVal Index As Integer) As Range
            Get
                Return New Range(Sheet, Row1, Column1 + Index - 1, Row2, Column1 + Index - 1)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, Column1, 1048576, Column2)
            End Get
        End Property

        ''' <summary>The smallest range that holds both cells.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Range, ByVal Cell2 As Range) As Range
            Get
                Return New Range(Sheet, Math.Min(Cell1.Row1, Cell2.Row1), Math.Min(Cell1.Column1, Cell2.Column1), Math.Max(Cell1.Row2, Cell2.Row2), Math.Max(Cell1.Column2, Cell2.Column2))
            End Get
        End Property

        Public WriteOnly Property ColumnWidth As Double
            Set(ByVal value As Double)
                For column As Integer = Column1 To Column2
                    Sheet.ColumnWidths(ColumnName(column)) = value
                Next
            End Set
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        ''' <summary>
        ''' These are stored on this Range object only and never written by Save, unlike Excel,
        ''' where they format the cells.
        ''' </summary>
        Public Property HorizontalAlignment As Object
        Public Property IndentLevel As Object
        Public Property ShrinkToFit As Object

        Public Property NumberFormatLocal As Object
            Get
                ' Only the first cell's format is returned; Excel gives Null for a range of mixed
                ' formats.
                Return CellList()(0).NumberFormat
            End Get
            Set(ByVal value As Object)
                For Each cell As Cell In CellList()
                    cell.NumberFormat = CStr(value)
                Next
            End Set
        End Property

        Public Property Value As Object
            Get
                ' Only the first cell's value is returned; Excel gives a two-dimensional array for
                ' a range of more than one cell.
                Return CellList()(0).Value
            End Get
            Set(ByVal value As Object)
                For Each cell As Cell In CellList()
                    cell.Value = value
                Next
            End Set
        End Property

        ''' <summary>Merging keeps the value of the top-left cell only.</summary>
        Public Sub Merge()
            For Each cell As Cell In CellList().Skip(1)
                cell.Value = Nothing
            Next
            Sheet.MergedAreas.Add(AreaName())
        End Sub

        Public Sub UnMerge()
            ' Only an area with exactly this address is removed, while Excel unmerges whatever
            ' merged area the range touches.
            Sheet.MergedAreas.Remove(AreaName())
        End Sub

        Friend Function CellList() As List(Of Cell)
            Dim cells As New List(Of Cell)
            For row As Integer = Row1 To Row2
                For column As Integer = Column1 To Column2
                    cells.Add(Sheet.CellAt(ColumnName(column) & row))
                Next
            Next
            Return cells
        End Function

        Private Function AreaName() As String
            Return ColumnName(Column1) & Row1 & ":" & ColumnName(Column2) & Row2
        End Function

        ''' <summary>1 is "A", 26 "Z", 27 "AA".</summary>
        Private Shared Function ColumnName(ByVal column As Integer) As String
            Dim sName As String = ""
            Do While column > 0
                sName = Chr(65 + (column - 1) Mod 26) & sName
                column = (column - 1) \ 26
            Loop
            Return sName
        End Function
    End Class

    Public Class Borders
        Private ReadOnly Owner As Range

        Friend Sub New(ByVal owner As Range)
            Me.Owner = owner
        End Sub

        Public WriteOnly Property LineStyle As XlLineStyle
            Set(ByVal value As XlLineStyle)
                For Each cell As Cell In Owner.CellList()
                    cell.LineStyle = value
                Next
            End Set
        End Property
    End Class
End Namespace
