Imports ClassLibraryThings

''' <summary>
''' The program's shared state: the polygon as read from Jw_cad, its triangles, the area table's
''' values and layout, and the settings chosen in Form1.
''' </summary>
Module Hairetsu
    Public Structure TriAngle
        Public TopPnt As Point
        Public BasePntA As Point
        Public BasePntB As Point
        ' 垂線の足と重心
        Public Axis As Point
        Public Focus As Point
        Public height As Double
        Public BaseLng As Double
    End Structure

    Public Structure TriOutput
        Public Calcul As String
        Public Squar As Double
    End Structure

    Public Structure TableLine
        Public StPoint As Point
        Public EnPoint As Point
    End Structure

    Public Structure Table
        Public Rows() As TableLine
        Public Columns() As TableLine
        Public MidashPst As Point
        Public TopMdsPst() As Point
        Public CntnsPst(,) As Point
        Public BtmSum1Pst() As Point
        Public BtmSum2Pst() As Point
    End Structure

    Public stStrtPoly() As Point
    Public stTriAngle() As TriAngle
    Public stTriOutput() As TriOutput
    Public stTable As Table
    Public TtlSqr As Double
    Public SqrSumOutPut As Double
    Public SqrSumOutPut2 As Double
    ' 0 原点から最も遠い頂点, 1 最長辺, 2 最短辺, 3 ランダム
    Public iKaisekiMode As Integer
    ' 0 倍面積の表, 1 面積と計算式の表
    Public iHyouType As Integer
    Public iDecimal As Integer
    Public sHyouName As String
    Public siTxtTypeH As Single
    Public siTxtTypeW As Single
    Public sFilePathD2 As String
    Public sArrayD2() As String
    Public MyCal As New Calculation2D
End Module
