' Builds a monthly sales worksheet in Excel through late-bound objects, with ViewReport as its
' single entry point. It reads the data file into a ReadEcrDataClass, then lays out a title row,
' one row per data record and a formula total row, all placed from the constants below and the
' record count. Borders, number formats and fonts are applied around the written values and
' buttons are added. The sheet is then finished with CreateEndSheet before an optional combination
' or pie graph is built from ranges on it.
Imports TALSALIN.Sale.IniFile
Imports Microsoft.VisualBasic


''' -----------------------------------------------------------------------------
''' Class : ViewMonthClass
''' 
''' -----------------------------------------------------------------------------
''' <summary>
'''   月計帳票の生成
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ViewMonthClass
    Inherits ExcelClass


    ' セル位置
    Private Const CELL_Y_TITLE As Integer = 5     ' 項目行
    ''' <summary>
    ''' Titles start here and run to the right, one column per entry from list item 20, so three
    ''' titles would fill F5:H5.
    ''' </summary>
    Private Const CELL_X_TITLE As Integer = 6     ' 項目列

    ''' <summary>
    ''' The value rows begin directly below the title row, so row CELL_Y_TITLE + n is the last data
    ''' row for n records and CELL_Y_TITLE + n + 1 is the total row. Several range expressions below
    ''' rely on this one-row offset.
    ''' </summary>
    Private Const CELL_Y_VALUE As Integer = 6     ' 値行
    Private Const CELL_X_REC As Integer = 6        ' 値列(日付)
    Private Const CELL_X_QTY As Integer = 7       ' 値列(売上客数)
    Private Const CELL_X_AMT As Integer = 8       ' 値列(売上額)

    Private Const CELL_Y_TOTALLINE As Integer = 1 ' 合計ラインの行
    ''' <summary>
    ''' CELL_X_REC, CELL_X_TITLE and CELL_X_TOTAL are all column 6. The dates, the first title and
    ''' the total label share one column.
    ''' </summary>
    Private Const CELL_X_TOTAL As Integer = 6     ' 売上計セル


    '''=========================================================================
    '''<summary>月計帳票を作成する</summary>
    '''<param name="argStrSheetName">シート名</param>
    '''<param name="argStrXZData">データファイル名</param>
    '''<param name="argStrPgmData">プログラムファイル名</param>
    '''<remarks></remarks>
    '''=========================================================================
    Public Shared Sub ViewReport(ByVal argStrSheetName As String, _
                                 ByVal argStrXZData As String, ByVal argStrPgmData As String, _
                                 ByVal argStrXZ As String, ByVal argStrDailyPT As String)

        ' Declared as Object, so the worksheet's members such as Cells, Range and Address are
        ' bound at run time.
        Dim objSheet As Object
        Dim ecrData As ReadEcrDataClass

        ' エクセル新規作成
        objSheet = CreateSheet(argStrSheetName)

        '-----------------------------------------------------------------------
        ' データ取得
        '-----------------------------------------------------------------------
        ecrData = New ReadEcrDataClass
        ' Everything below reads from what this call loads: DataSecList supplies one sheet row per
        ' record, and HeaderList row 1 supplies the settings passed to the number formats.
        ecrData.ReadText(argStrXZData)

        '-----------------------------------------------------------------------
        ' タイトル(表題)作成
        '-----------------------------------------------------------------------
        Dim strGraphRange As String
        Dim strQtyRange As String
        Dim strPrintInfo As String

        Dim intRecCnt As Integer
        ' Every row position below depends on this count; with 31 records the data fills rows 6 to
        ' 36 and the total sits on row 37.
        intRecCnt = ecrData.DataSecList.Items.Count

        ' 列幅セット
        Dim objColWidth() As Object = New Object() {2, 2, 2, 2, 2, 6, 10, 12, 2, 2, 2, 2, 20}
        ' Thirteen widths cover columns A through M. Setting ColumnWidth through a single cell in
        ' row 1 changes the whole column.
        For ii As Integer = 0 To objColWidth.Length - 1
            objSheet.Cells(1, ii + 1).ColumnWidth = objColWidth(ii)
        Next

        ' The returned text is kept for the graph calls at the end.
        strPrintInfo = CreateReportInfoClass.CreateReportInfo(objSheet, ecrData.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

        '-----------------------------------------------------------------------
        ' ヘッダー罫線セット
        '-----------------------------------------------------------------------
        DrawLine(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_AMT))

        '-----------------------------------------------------------------------
        '***** 縦罫線をセット
        '-----------------------------------------------------------------------
        objSheet.Range(objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), _
                       objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT)).Borders(Xl.xlBottom).LineStyle = Xl.xlDouble

        ' This double line over the total row matches the one under the title row, so the data
        ' block sits between two double rules within columns F to H.
        objSheet.Range(objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_TOTAL), _
                       objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_AMT)).Borders(Xl.xlTop).LineStyle = Xl.xlDouble

        '-----------------------------------------------------------------------
        ' 項目生成
        '-----------------------------------------------------------------------
        Dim strTitles() As String
        Dim Cell As Object

        ' リスト取得
        strTitles = (New ListItemClass).GetListItem(20)  ' 項目名称

        ' セット
        For ii As Integer = 0 To strTitles.Length - 1

            Cell = objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + ii)    ' 項目名セット
            Cell.Value = strTitles(ii)
            Cell.HorizontalAlignment = Xl.xlCenter

            Cell = Nothing
        Next

        ' 売上計タイトルセット
        Cell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_TOTAL)
        Cell.HorizontalAlignment = Xl.xlCenter
        ' The total label goes in the date column, directly under the last record.
        Cell.Value = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTotal

        Cell = Nothing

        '-----------------------------------------------------------------------
        ' 値部分の整形
        '-----------------------------------------------------------------------
        ' 位置合わせ
        objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_TITLE), _
                       objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_TITLE)).HorizontalAlignment = Xl.xlCenter

        ' 数値フォーマット
        objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), _
                       objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_QTY)).NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(ecrData.HeaderList.Items(1).SubItems(7).Text))
        ' The amount column's format uses header field 8 with first argument 3, while the count
        ' column uses field 7 with 2. CInt throws if either header text is not numeric.
        objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), _
                       objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_AMT)).NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(ecrData.HeaderList.Items(1).SubItems(8).Text))

        '-----------------------------------------------------------------------
        ' データセット
        '-----------------------------------------------------------------------
        For ii As Integer = 0 To intRecCnt - 1
            ' Fields 0, 1 and 2 of each record map to the date, count and amount columns. The
            ' count and amount texts pass through CreateQty and CreateAmt before they are stored.
            objSheet.Cells(CELL_Y_VALUE + ii, CELL_X_REC) = ecrData.DataSecList.Items(ii).SubItems(0).Text    ' 月日時分
            objSheet.Cells(CELL_Y_VALUE + ii, CELL_X_QTY) = CreateQty(ecrData.DataSecList.Items(ii).SubItems(1).Text) ' 売上客数
            objSheet.Cells(CELL_Y_VALUE + ii, CELL_X_AMT) = CreateAmt(ecrData.DataSecList.Items(ii).SubItems(2).Text) ' 売上額
        Next

        '-----------------------------------------------------------------------
        ' 合計行のセット
        '-----------------------------------------------------------------------
        Dim ObjCell As Object

        ' 客数
        ObjCell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_QTY)
        ' The count total uses the same header setting as the count cells above it.
        ObjCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(ecrData.HeaderList.Items(1).SubItems(7).Text))
        ' The sum runs from the first value row to row CELL_Y_TITLE + intRecCnt, which is the last
        ' data row. With 31 records it becomes =SUM($G$6:$G$36) on row 37, since Address returns
        ' absolute references by default.
        ObjCell.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY).Address(), _
                                               objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_QTY).Address())
        ObjCell = Nothing

        ' 売上計
        ObjCell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_AMT)
        ' The amount total follows the same layout as the count total, using column H and the
        ' format from header field 8.
        ObjCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(ecrData.HeaderList.Items(1).SubItems(8).Text))
        ObjCell.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT).Address, _
                                               objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_AMT).Address)
        ObjCell = Nothing

        ' フォントセット
        Call SetFont(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intRecCnt + 1, CELL_X_AMT), False)

        '-----------------------------------------------------------------------
        ' ボタン生成
        '-----------------------------------------------------------------------
        SetButtonClass.PrintButtonClass.CreateButton(objSheet, 322, 69, String.Format("C{0}:M{1}", 1, intRecCnt + 6))
        ' The graph and close buttons share the left position 322 with the print button and stack
        ' below it at heights 110 and 150.
        SetButtonClass.GraphButtonClass.CreateButton(objSheet, 322, 110)
        SetButtonClass.CloseButtonClass.CreateButton(objSheet, 322, 150)

        '-----------------------------------------------------------------------
        ' 終端処理
        '-----------------------------------------------------------------------
        Call CreateEndSheet(objSheet)

        '-----------------------------------------------------------------------
        ' グラフ作成
        '-----------------------------------------------------------------------
        If GraphClass.GetGraphType(20) = Xl.xlCombination Then
            ' 縦棒グラフ
            strGraphRange = String.Format("{0}:{1}", objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, _
                                               objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_AMT).Address)
            ' The combination graph takes the title row plus all data rows across columns F to H,
            ' so the total row is left out of the chart. The titles and the text from
            ' CreateReportInfo are passed along with it.
            Call GraphClass.CreateGraphSheet(objSheet, argStrSheetName, strGraphRange, strTitles, strPrintInfo) ' 基本情報のグラフ作成

        ElseIf GraphClass.GetGraphType(20) = Xl.xlPie Then
            ' 円グラフ
            strQtyRange = String.Format("{0}:{1}", objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, _
                                              objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_QTY).Address)

            Dim strGraphArea As String
            ' The pie graph gets two ranges: a count range over F and G, and a comma-joined union
            ' of the date column F and the amount column H. The union pairs dates with amounts
            ' without the count column between them, and both ranges stop at the last data row.
            strGraphArea = String.Format("{0}:{1}, {2}:{3}", objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, _
                                                     objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_TITLE).Address, _
                                                     objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT).Address(), _
                                                     objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_AMT).Address())

            ' For any graph type other than combination or pie, neither branch runs and the sheet
            ' is left without a graph.
            Call GraphClass.CreateGraphSheet_Pie(objSheet, argStrSheetName, strQtyRange, strGraphArea, strTitles, strPrintInfo) ' 基本情報のグラフ(円)作成

        End If

    End Sub

End Class
