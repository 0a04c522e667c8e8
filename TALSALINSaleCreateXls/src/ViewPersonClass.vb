''' <summary>
''' Builds one worksheet that lists report rows with a name, quantity and amount. It reads the
''' report text, and the program text if given, with ReadEcrDataClass. It then sets the column
''' widths, writes the header block through CreateReportInfoClass and draws a boxed title row with
''' the data rows below it. Next it sets number formats, fills one row per data entry and adds print
''' and close buttons before CreateEndSheet finishes the sheet. The number of entries in the
''' report's data section sets the size of the border, format, font and print ranges.
''' </summary>
Public Class ViewPersonClass
    Inherits ExcelClass
    ''' <summary>
    ''' Titles sit on row 5 and data starts on row 6, in columns 6 to 9.
    ''' </summary>
    Const CELL_Y_TITLE As Integer = 5
    Const CELL_X_TITLE As Integer = 6
    Const CELL_Y_VALUE As Integer = 6 'Data
    Const CELL_X_REC As Integer = 6
    Const CELL_X_CHAR As Integer = 7
    Const CELL_X_QTY As Integer = 8
    Const CELL_X_AMT As Integer = 9

    Public Shared Sub ViewReport(ByVal argStrSheetName As String, ByVal argStrXZData As String, ByVal argStrPgmData As String, ByVal argStrXZ As String, ByVal argStrDailyPT As String)
        Dim objSheet As Object
        Dim objReadPgm As ReadEcrDataClass
        ' Entry i sets the width of column i + 1, so the thirteen widths cover columns A to M.
        Dim COL_WIDTH() As Object = {2, 2, 2, 2, 2, 6.25, 15, 10, 12, 2, 2, 2, 20}
        Dim objcells As Object
        Dim i As Integer
        Dim strTitles() As String

        objSheet = ExcelClass.CreateSheet(argStrSheetName)
        Dim objReadrpt As New ReadEcrDataClass
        objReadrpt.ReadText(argStrXZData)

        Dim nRptCount As Integer = objReadrpt.DataSecList.Items.Count
        ' objReadPgm is only assigned here, and it is only read in the Else branch below, which
        ' runs under the same condition.
        If Not argStrPgmData Is Nothing Then
            objReadPgm = New ReadEcrDataClass
            objReadPgm.ReadText(argStrPgmData)
        End If

        For i = 0 To COL_WIDTH.Length - 1
            objSheet.Cells(1, i + 1).ColumnWidth = COL_WIDTH(i)
        Next

        ''''''Form Information'''''
        CreateReportInfoClass.CreateReportInfo(objSheet, objReadrpt.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

        ' The box covers the title row plus nRptCount rows; for three entries that is rows 5 to 8,
        ' columns 6 to 9.
        ExcelClass.DrawLine(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + nRptCount, CELL_X_AMT))

        objSheet.Range(objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT)).Borders(ExcelClass.Xl.xlBottom).LineStyle = ExcelClass.Xl.xlDouble

        ' Titles are placed left to right from column 6, so only four of them fall inside the
        ' boxed columns.
        strTitles = New IniFile.ListItemClass().GetListItem(17)
        For i = 0 To strTitles.Length - 1
            Dim objtitle As Object
            objtitle = objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + i)
            objtitle.Value = strTitles(i)
            objtitle.HorizontalAlignment = ExcelClass.Xl.xlCenter
            objtitle = Nothing
        Next

        ' Column 6 holds the label (CELL_X_TITLE equals CELL_X_REC), so the labels get this centred
        ' number format.
        objcells = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_REC), objSheet.Cells(CELL_Y_VALUE + nRptCount - 1, CELL_X_REC))
        objcells.NumberFormat = CellViewFormatClass.MakeNumberFormat(0, 0)
        objcells.HorizontalAlignment = ExcelClass.Xl.xlCenter
        objcells = Nothing

        ' Decimal places come from header row 1, with field 7 for quantity and field 8 for amount
        ' on the next statement; CInt throws if the text is not numeric.
        objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), objSheet.Cells(CELL_Y_VALUE + nRptCount - 1, CELL_X_QTY)).NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objReadrpt.HeaderList.Items(1).SubItems(7).Text))

        objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), objSheet.Cells(CELL_Y_VALUE + nRptCount - 1, CELL_X_AMT)).NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objReadrpt.HeaderList.Items(1).SubItems(8).Text))

        With objSheet
            For i = 0 To nRptCount - 1
                ' The field layout depends on the source: report-only data takes quantity and
                ' amount from fields 4 and 5, while data with program text takes them from fields
                ' 1 and 2.
                If argStrPgmData Is Nothing Then
                    .Cells(CELL_Y_VALUE + i, CELL_X_TITLE) = objReadrpt.DataSecList.Items(i).SubItems(0).Text
                    .Cells(CELL_Y_VALUE + i, CELL_X_CHAR).Value = objReadrpt.DataSecList.Items(i).SubItems(1).Text  '名称
                    .Cells(CELL_Y_VALUE + i, CELL_X_QTY) = ExcelClass.CreateQty(objReadrpt.DataSecList.Items(i).SubItems(4).Text)  '数量
                    .Cells(CELL_Y_VALUE + i, CELL_X_AMT) = ExcelClass.CreateAmt(objReadrpt.DataSecList.Items(i).SubItems(5).Text)   '金額
                Else
                    .Cells(CELL_Y_VALUE + i, CELL_X_TITLE) = objReadrpt.DataSecList.Items(i).SubItems(0).Text
                    ' Program data supplies the name at the same index, so its list must hold at
                    ' least nRptCount entries in the same order as the report data.
                    .Cells(CELL_Y_VALUE + i, CELL_X_CHAR).Value = objReadPgm.DataSecList.Items(i).SubItems(1).Text  '名称
                    .Cells(CELL_Y_VALUE + i, CELL_X_QTY) = ExcelClass.CreateQty(objReadrpt.DataSecList.Items(i).SubItems(1).Text)  '数量
                    .Cells(CELL_Y_VALUE + i, CELL_X_AMT) = ExcelClass.CreateAmt(objReadrpt.DataSecList.Items(i).SubItems(2).Text)   '金額
                End If
            Next
        End With

        ' The font is set over the same block as the border, and the print range set below runs
        ' from C1 to column M at row nRptCount + 6, for example C1:M9 for three entries.
        ExcelClass.SetFont(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + nRptCount, CELL_X_AMT), False)

        '=　プリントボタン
        SetButtonClass.PrintButtonClass.CreateButton(objSheet, 401, 69, String.Format("C{0}:M{1}", 1, nRptCount + CELL_Y_VALUE))

        '=　閉じるボタン
        SetButtonClass.CloseButtonClass.CreateButton(objSheet, 401, 110)
        ' Called last, after both buttons have been placed.
        ExcelClass.CreateEndSheet(objSheet)
    End Sub
End Class
