''' <summary>
''' Builds a worksheet of transaction counts from register data, one row per record of the XZ text
''' with number, name, quantity and amount. ViewReport works in a fixed order: column widths, report
''' header, borders, title row, number formats, data rows, fonts, buttons, and lastly
''' CreateEndSheet. When program data text is given, names come from it, and quantity and amount
''' come from other fields of the XZ records. The constants put the title row at 5 and the data from
''' row 6, in columns 6 to 9.
''' </summary>
Public Class ViewDealingsClass
    Inherits ExcelClass

    ''' <summary>
    ''' Positions are 1-based sheet rows and columns. Title and record number share column 6, so the
    ''' format range from CELL_X_TITLE to CELL_X_REC is that one column.
    ''' </summary>
    Const CELL_Y_TITLE = 5
    Const CELL_X_TITLE = 6
    Const CELL_Y_VALUE = 6
    Const CELL_X_REC = 6
    Const CELL_X_CHAR = 7
    Const CELL_X_QTY = 8
    Const CELL_X_AMT = 9

    ''' <summary>
    ''' Nothing for argStrPgmData selects the XZ-only field layout. argStrXZ and argStrDailyPT are
    ''' only passed on to the header builder.
    ''' </summary>
    Public Shared Sub ViewReport(ByVal argStrSheetName As String, ByVal argStrXZData As String, _
                                ByVal argStrPgmData As String, _
                                ByVal argStrXZ As String, ByVal argStrDailyPT As String)
        Dim xlSheet = CreateSheet(argStrSheetName)
        Dim objXZData As New ReadEcrDataClass()
        objXZData.ReadText(argStrXZData)
        ' This record count sets how many rows are written, bordered, formatted and printed.
        Dim intRecCount As Integer = objXZData.DataSecList.Items.Count
        Dim objPgmData As ReadEcrDataClass
        If (argStrPgmData IsNot Nothing) Then
            objPgmData = New ReadEcrDataClass()
            objPgmData.ReadText(argStrPgmData)
        End If

        '-------------------------------------------------------------------------------
        '   列幅の設定
        '-------------------------------------------------------------------------------
        Dim arrWidth() = _
                        {2, 2, 2, 2, 2, 6.25, _
                         15, 10, 12, _
                         2, 2, 2, 20}
        ' The widths cover columns 1 to 13 (A to M), the same columns as the print range set
        ' later.
        With xlSheet
            For ints = 0 To arrWidth.Length - 1
                .Cells(1, ints + 1).ColumnWidth = arrWidth(ints)
            Next
        End With

        '---------------------------------------------------------------------------
        ' 帳票ヘッダ情報
        '---------------------------------------------------------------------------
        CreateReportInfoClass.CreateReportInfo(xlSheet, objXZData.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

        '----------------------------------------------------------------------------
        '   罫線の描画
        '----------------------------------------------------------------------------
        DrawLine(xlSheet, _
                 xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), _
                 xlSheet.Cells(CELL_Y_TITLE + intRecCount, CELL_X_AMT))

        'タイトル行の下部罫線
        With xlSheet.Range(xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE) _
                           , xlSheet.Cells(CELL_Y_TITLE, CELL_X_AMT))
            ' The grid drawn above spans the title row plus intRecCount rows. The double line
            ' under the title row sets the headings apart from the data.
            .Borders(Xl.xlBottom).LineStyle = Xl.xlDouble
        End With

        'タイトルのセット
        Dim arrTitle() As String = New IniFile.ListItemClass().GetListItem(12)    '取引点数の項目名
        ' Headings fill the title row from column 6, one cell per list entry; with four entries
        ' they end at column 9, where the grid ends.
        For ints = 0 To arrTitle.Length - 1
            With xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + ints)
                .Value = arrTitle(ints)
                .HorizontalAlignment = Xl.xlCenter
            End With

        Next

        'Item 
        With xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_TITLE), _
                           xlSheet.Cells(CELL_Y_VALUE + intRecCount - 1, CELL_X_REC))
            .NumberFormat = CellViewFormatClass.MakeNumberFormat(0, 0)
            .HorizontalAlignment = Xl.xlCenter
        End With

        'QTY 
        With xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), _
            xlSheet.Cells(CELL_Y_VALUE + intRecCount - 1, CELL_X_QTY))
            ' Quantity and amount formats take their setting from the second header record, fields
            ' 7 and 8. CInt throws if that text is not numeric.
            .NumberFormat = CellViewFormatClass.MakeNumberFormat( _
                            2, CInt(objXZData.HeaderList.Items(1).SubItems(7).Text))
        End With

        'AMT
        With xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), _
            xlSheet.Cells(CELL_Y_VALUE + intRecCount - 1, CELL_X_AMT))
            .NumberFormat = CellViewFormatClass.MakeNumberFormat( _
                            3, CInt(objXZData.HeaderList.Items(1).SubItems(8).Text))
        End With

        ' データの表示
        With xlSheet
            ' Record i goes to row 6 + i. With 10 records the data fills rows 6 to 15, and the
            ' print range becomes C1:M16.
            For ints = 0 To intRecCount - 1
                '------------------------------------------------------------------------        
                ' No.、名称、数量、金額
                If (argStrPgmData Is Nothing) Then
                    .Cells(CELL_Y_VALUE + ints, CELL_X_TITLE) = objXZData.DataSecList.Items(ints).SubItems(0).Text  'NO
                    .Cells(CELL_Y_VALUE + ints, CELL_X_CHAR) = objXZData.DataSecList.Items(ints).SubItems(1).Text.Trim(" "c)    '  CHAR
                    .Cells(CELL_Y_VALUE + ints, CELL_X_QTY) = CreateQty( _
                                        objXZData.DataSecList.Items(ints).SubItems(4).Text)   'QTY value
                    .Cells(CELL_Y_VALUE + ints, CELL_X_AMT) = CreateAmt( _
                                        objXZData.DataSecList.Items(ints).SubItems(5).Text)                     'AMT value
                Else
                    .Cells(CELL_Y_VALUE + ints, CELL_X_TITLE) = objXZData.DataSecList.Items(ints).SubItems(0).Text  'NO
                    ' Names come from the program-data record at the same index, so that data
                    ' needs at least as many records as the XZ data. Quantity and amount come from
                    ' XZ fields 1 and 2 here, not 4 and 5.
                    .Cells(CELL_Y_VALUE + ints, CELL_X_CHAR) = objPgmData.DataSecList.Items(ints).SubItems(1).Text.Trim(" "c)    '  CHAR
                    .Cells(CELL_Y_VALUE + ints, CELL_X_QTY) = CreateQty( _
                                        objXZData.DataSecList.Items(ints).SubItems(1).Text)   'QTY value
                    .Cells(CELL_Y_VALUE + ints, CELL_X_AMT) = CreateAmt( _
                                        objXZData.DataSecList.Items(ints).SubItems(2).Text)                     'AMT value
                End If
                ' A row whose name cell is empty gets height zero. This hides unnamed records but
                ' keeps their row positions.
                If (.Cells(CELL_Y_VALUE + ints, CELL_X_CHAR).Value = Nothing) Then
                    .Cells(CELL_Y_VALUE + ints, CELL_X_CHAR).RowHeight = 0
                End If
            Next
        End With

        '-----------------------------------------------------------------------------
        '   フォントの設定
        '-----------------------------------------------------------------------------
        SetFont(xlSheet, xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), _
                xlSheet.Cells(CELL_Y_TITLE + intRecCount, CELL_X_AMT), False)

        '------------------------------------------------------------------------------
        ' ボタンの設定
        '------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------
        ' 印刷ボタン
        '-------------------------------------------------------------------------------
        SetButtonClass.PrintButtonClass.CreateButton(xlSheet, 401, 69, _
                                                      String.Format("C{0}:M{1}", 1, intRecCount + 6))
        '------------------------------------------------------------------------------
        ' 閉じるボタン
        '------------------------------------------------------------------------------
        SetButtonClass.CloseButtonClass.CreateButton(xlSheet, 401, 110)
        ' Runs once every cell, format and button is in place, as the last step for the sheet.
        CreateEndSheet(xlSheet)
    End Sub
End Class
