' Builds one worksheet report from ECR text data. It reads the data section into rows and lays out
' a titled table with a code, text, quantity and amount column for each row, with a SUM total row
' beneath. It then adds print, graph and close buttons and, depending on the graph type, a chart.
' When program data text is also supplied, its second column supplies the row text and the ECR
' quantity and amount are read from different column positions. The ECR data section's row count
' sizes every range, border, formula and print area.
Option Explicit On

Public Class ViewSectionClass
    Inherits ExcelClass

    ''' <summary>
    ''' Coordinates are 1-based Excel row and column numbers. Titles sit in row 5, data starts in
    ''' row 6, and the total row falls one row below the last data row.
    ''' </summary>
    Const CELL_Y_TITLE = 5
    Const CELL_X_TITLE = 6

    Const CELL_Y_VALUE = 6
    Const CELL_X_REC = 6
    Const CELL_X_CHAR = 7
    Const CELL_X_QTY = 8
    Const CELL_X_AMT = 9

    Const CELL_Y_TOTALLINE = 1
    Const CELL_X_TOTAL = 7


    Public Shared Sub ViewReport(ByVal argStrSheetName As String, _
                                ByVal argStrXZData As String, _
                                ByVal argStrPgmData As String, _
                                ByVal argStrXZ As String, _
                                ByVal argStrDailyPT As String)

        Dim w_oSheet As Object
        w_oSheet = ExcelClass.CreateSheet(argStrSheetName)

        Dim EcrData As New ReadEcrDataClass
        EcrData.ReadText(argStrXZData)
        ' Every range below is sized from this count. For example, 10 items put data in rows 6 to
        ' 15 and the total row in row 16.
        Dim intRowEnd As Integer = EcrData.DataSecList.Items.Count

        ' Stays Nothing unless program text is given. The loop tests the argument instead, and
        ' both conditions agree.
        Dim PgmData As ReadEcrDataClass = Nothing
        If argStrPgmData IsNot Nothing Then
            PgmData = New ReadEcrDataClass
            PgmData.ReadText(argStrPgmData)
        End If

        ' Widths apply to columns A to M in order, so 6.25 sets column F and 15 sets the text
        ' column G.
        Dim arrWidth() As Object = {2, 2, 2, 2, 2, 6.25, 15, 10, 12, 2, 2, 2, 20}
        Dim i As Integer
        For i = 0 To arrWidth.Length - 1
            w_oSheet.Cells(1, i + 1).ColumnWidth = arrWidth(i)
        Next

        '製表情報
        Dim w_strPrintInfo As String = CreateReportInfoClass.CreateReportInfo(w_oSheet, EcrData.HeaderList, 0, _
                                                                              argStrXZData, argStrXZ, argStrDailyPT)

        '合計
        ExcelClass.DrawLine(w_oSheet, w_oSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_AMT))

        ' A double line under the title row separates the headings from the data rows.
        w_oSheet.Range(w_oSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), w_oSheet.Cells(CELL_Y_TITLE, CELL_X_AMT)).Borders(ExcelClass.Xl.xlBottom).LineStyle = ExcelClass.Xl.xlDouble

        ExcelClass.DrawLine(w_oSheet, w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_CHAR), w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_AMT))

        w_oSheet.Range(w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_CHAR), w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_AMT)).Borders(ExcelClass.Xl.xlTop).LineStyle = ExcelClass.Xl.xlDouble

        ' 列挙体初期化
        Dim w_arrItem() As String
        ' The list for key 15 is written across row 5 starting at column F. It is reused later as
        ' the combination chart's item names.
        w_arrItem = (New TALSALIN.Sale.IniFile.ListItemClass).GetListItem(15)

        ' 一般合計行出力
        For i = 0 To w_arrItem.Length - 1
            With w_oSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + i)
                .Value = w_arrItem(i)
                .HorizontalAlignment = ExcelClass.Xl.xlCenter
            End With
        Next

        ' 小計行文字
        With w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_CHAR)
            .HorizontalAlignment = ExcelClass.Xl.xlCenter
            .Value = TALSALIN.Sale.IniFile.CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTotal
        End With

        ' CD名称セル
        With w_oSheet.Range(w_oSheet.Cells(CELL_Y_VALUE, CELL_X_REC), w_oSheet.Cells(CELL_Y_VALUE + intRowEnd - 1, CELL_X_REC))
            ' The code cells in rows 6 to 5+n are centred and formatted with MakeNumberFormat(0,
            ' 0). The quantity and amount columns take their second argument from header item 1,
            ' sub-items 7 and 8.
            .NumberFormat = CellViewFormatClass.MakeNumberFormat(0, 0)
            .HorizontalAlignment = ExcelClass.Xl.xlCenter
        End With

        ' Qtyセル
        w_oSheet.Range(w_oSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), w_oSheet.Cells(CELL_Y_VALUE + intRowEnd - 1, CELL_X_QTY)).NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(EcrData.HeaderList.Items(1).SubItems(7).Text))

        ' 金額セル
        w_oSheet.Range(w_oSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), w_oSheet.Cells(CELL_Y_VALUE + intRowEnd - 1, CELL_X_AMT)).NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(EcrData.HeaderList.Items(1).SubItems(8).Text))

        With w_oSheet
            'ECRデータの書出し
            For i = 0 To intRowEnd - 1
                If argStrPgmData Is Nothing Then
                    ' Without program data, all four cells come from ECR sub-items 0, 1, 4 and 5.
                    .Cells(CELL_Y_VALUE + i, CELL_X_REC) = EcrData.DataSecList.Items(i).SubItems(0).Text
                    .Cells(CELL_Y_VALUE + i, CELL_X_CHAR) = EcrData.DataSecList.Items(i).SubItems(1).Text
                    .Cells(CELL_Y_VALUE + i, CELL_X_QTY) = ExcelClass.CreateQty(EcrData.DataSecList.Items(i).SubItems(4).Text)
                    .Cells(CELL_Y_VALUE + i, CELL_X_AMT) = ExcelClass.CreateAmt(EcrData.DataSecList.Items(i).SubItems(5).Text)
                Else
                    ' With program data, only the text comes from PgmData, which is indexed by the
                    ' same i and so needs at least intRowEnd items. Quantity and amount then come
                    ' from ECR sub-items 1 and 2.
                    .Cells(CELL_Y_VALUE + i, CELL_X_REC) = EcrData.DataSecList.Items(i).SubItems(0).Text
                    .Cells(CELL_Y_VALUE + i, CELL_X_CHAR) = PgmData.DataSecList.Items(i).SubItems(1).Text
                    .Cells(CELL_Y_VALUE + i, CELL_X_QTY) = ExcelClass.CreateQty(EcrData.DataSecList.Items(i).SubItems(1).Text)
                    .Cells(CELL_Y_VALUE + i, CELL_X_AMT) = ExcelClass.CreateAmt(EcrData.DataSecList.Items(i).SubItems(2).Text)
                End If
            Next
        End With

        ' 合計セル
        With w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_QTY)
            ' The quantity and amount totals reuse the row precision.
            .NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(EcrData.HeaderList.Items(1).SubItems(7).Text))
            ' The sum runs from row 6 to row 5+n, the last data row. Address returns absolute
            ' references, so 10 rows give =SUM($H$6:$H$15).
            .Value = String.Format("=SUM({0}:{1})", _
                                    w_oSheet.Cells(CELL_Y_VALUE, CELL_X_QTY).Address, _
                                    w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_QTY).Address)
        End With

        With w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_AMT)
            .NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(EcrData.HeaderList.Items(1).SubItems(8).Text))

            .Value = String.Format("=SUM({0}:{1})", _
                                    w_oSheet.Cells(CELL_Y_VALUE, CELL_X_AMT).Address, _
                                    w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_AMT).Address)
        End With

        ' フォント設定
        ExcelClass.SetFont(w_oSheet, _
                           w_oSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), _
                           w_oSheet.Cells(CELL_Y_TITLE + intRowEnd + 1, CELL_X_AMT), _
                           False)

        ' The print area runs from column C to M and down through the total row, so 10 rows give
        ' C1:M16.
        SetButtonClass.PrintButtonClass.CreateButton(w_oSheet, 401, 69, String.Format("C{0}:M{1}", 1, intRowEnd + 6))
        SetButtonClass.GraphButtonClass.CreateButton(w_oSheet, 401, 110)
        SetButtonClass.CloseButtonClass.CreateButton(w_oSheet, 401, 150)

        ExcelClass.CreateEndSheet(w_oSheet)

        Dim strGraphRange As String
        ' The combination chart range runs from G5 to the last data row in column I. It covers
        ' titles, text, quantities and amounts but leaves out the total row.
        If GraphClass.GetGraphType(15) = Xl.xlCombination Then
            strGraphRange = String.Format("{0}:{1}", _
                                          w_oSheet.Cells(CELL_Y_TITLE, CELL_X_CHAR).Address, _
                                          w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_AMT).Address)
            GraphClass.CreateGraphSheet(w_oSheet, argStrSheetName, strGraphRange, w_arrItem, w_strPrintInfo)

        ElseIf GraphClass.GetGraphType(15) = Xl.xlPie Then
            ' 円グラフ作成
            Dim w_arrGraphTitle(3) As String
            Dim w_arrGraphItem() As String
            w_arrGraphItem = (New TALSALIN.Sale.IniFile.ListItemClass).GetListItem(15)

            ' The pie titles take list items 1 to 3 and skip item 0, the code column heading.
            For i = 0 To 2
                w_arrGraphTitle(i) = w_arrGraphItem(i + 1)
            Next i

            Dim strRange As String
            Dim strSumRange As String
            ' strRange covers text and quantity, for example $G$5:$H$15. strSumRange joins the
            ' text column and the amount column as two comma-separated areas, for example
            ' $G$5:$G$15, $I$5:$I$15.
            strRange = String.Format("{0}:{1}", _
                                     w_oSheet.Cells(CELL_Y_TITLE, CELL_X_CHAR).Address, _
                                     w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_QTY).Address)

            strSumRange = String.Format("{0}:{1}, {2}:{3}", _
                                     w_oSheet.Cells(CELL_Y_TITLE, CELL_X_CHAR).Address, _
                                     w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_CHAR).Address, _
                                     w_oSheet.Cells(CELL_Y_TITLE, CELL_X_AMT).Address, _
                                     w_oSheet.Cells(CELL_Y_TITLE + intRowEnd, CELL_X_AMT).Address)

            GraphClass.CreateGraphSheet_Pie(w_oSheet, argStrSheetName, strRange, strSumRange, w_arrGraphTitle, w_strPrintInfo)
        End If

    End Sub

End Class
