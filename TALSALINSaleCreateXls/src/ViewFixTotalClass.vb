' Builds an Excel report of fixed totals from an XZ data file and, when given, a program data file
' that supplies the business names. ViewReport reads the data, lays out columns, header, titles
' and number formats, then writes one row per data item. It hides rows whose name is empty or
' whose receipt number appears in the INI section FIXTTL_DISP. AmtTrim then reads the written
' cells back and overwrites the amounts of total rows set up in FIXTTL_ADDITEM, so it must run
' only after every data row has been filled. Font, buttons and CreateEndSheet finish the sheet.
Imports System.Text
Imports TALSALIN.Sale.IniFile

Public Class ViewFixTotalClass : Inherits ExcelClass
    ''' <summary>
    ''' The title row is row 5, starting at column 6 (F), so the data rows beginning at row 6 sit
    ''' directly below it.
    ''' </summary>
    Private Const CELL_Y_TITLE As Integer = 5
    Private Const CELL_X_TITLE As Integer = 6

    ''' <summary>
    ''' Data rows run from row 6 to row 6 + item count - 1. For example, 10 items fill rows 6 to 15.
    ''' </summary>
    Private Const CELL_Y_VALUE As Integer = 6                       '詳細部の出力開始位置（行）
    Private Const CELL_X_REC As Integer = 6                          'レシート№
    Private Const CELL_X_CHAR As Integer = 7                        '文字
    Private Const CELL_X_QTY As Integer = 8                         '数量（客数）
    Private Const CELL_X_AMT As Integer = 9                         '金額（売上）

    '-----------------------------------------------------------------------
    '機能：固定合計帳票を表示する
    '引数：argStrSheetName  : シート名
    '　　：argStrXZData　　: XZデータファイルパス
    '　　：argStrPgmData　 : プログラムデータファイルパス
    '　　：argStrXZ         : 印刷モード("X"：X集計、"Z"：Z集計)
    '　　：argStrDailyPT    : DAILY/PT1/PT2
    '-----------------------------------------------------------------------
    Public Shared Sub ViewReport(ByVal argStrSheetName As String, _
                                 ByVal argStrXZData As String, _
                                 ByVal argStrPgmData As String, _
                                 ByVal argStrXZ As String, _
                                 ByVal argStrDailyPT As String)
        Dim xlSheet As Object = CreateSheet(argStrSheetName)
        Dim objData As ReadEcrDataClass           'XZデータ用クラス
        Dim objPgmData As ReadEcrDataClass        'プログラムデータ用クラス
        Dim intRow As Integer                   '処理用(行)
        Dim intColumn As Integer                '処理用(列)
        Dim intItemCount As Integer             '処理用(項目数)
        Dim strHideData() As String             '非表示データ取得用
        Dim arrCol() As Object                  '列設定

        Dim xlRange As Object                   '取得セル用オブジェクト(セル範囲)
        Dim xlCell As Object                    '取得セル用オブジェクト(単一セル)

        '=================================================================
        '伝票の生成
        '=================================================================
        Dim arrJPText() As String

        'XZデータの読み込み
        objData = New ReadEcrDataClass()
        objData.ReadText(argStrXZData)
        ' The item count sizes every range, border and loop that follows, and AmtTrim uses it too.
        intItemCount = objData.DataSecList.Items.Count

        'ﾌﾟﾛｸﾞﾗﾑ設定の読み込み
        If argStrPgmData IsNot Nothing Then
            ' objPgmData is assigned only here, and it is read only in the branch where
            ' argStrPgmData is not Nothing, so the two checks must stay in step.
            objPgmData = New ReadEcrDataClass()
            objPgmData.ReadText(argStrPgmData)
        End If

        '***************
        '列幅の設定
        '***************
        arrCol = {2, 2, 2, 2, 2, 6.25, 15, 10, 12, 2, 2, 2, 20}
        ' The 13 widths map to columns A through M. Column F (6.25) holds the receipt number, G
        ' (15) the name, H (10) the quantity and I (12) the amount.
        For intColumn = 0 To arrCol.Length - 1
            xlSheet.Cells(1, intColumn + 1).ColumnWidth = arrCol(intColumn)
        Next intColumn

        '帳票ヘッダ情報
        CreateReportInfoClass.CreateReportInfo(xlSheet, objData.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

        '------------------------------------------------------------------------
        '非表示項目の設定処理
        '------------------------------------------------------------------------
        strHideData = IniFileClass.GetPrivateProfileStringByByteArray("FIXTTL_DISP", Nothing, CUtilIniClass.FilePath)

        '罫線の描画
        DrawLine(xlSheet, xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), xlSheet.Cells(CELL_Y_TITLE + intItemCount, CELL_X_AMT))

        'タイトル行の下部罫線を設定
        xlRange = xlSheet.Range(xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), xlSheet.Cells(CELL_Y_TITLE, CELL_X_AMT))
        ' The double bottom border on the title row (columns F to I) separates the titles from the
        ' data rows beneath it.
        xlRange.Borders(Xl.xlBottom).LineStyle = Xl.xlDouble

        'アイテムリストの読み込み
        arrJPText = New ListItemClass().GetListItem(11)
        ' Titles are written from column F rightward, one cell per entry returned by
        ' GetListItem(11).
        For intColumn = 0 To arrJPText.Length - 1
            'タイトルのセット
            xlCell = xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + intColumn)
            xlCell.Value = arrJPText(intColumn)
            xlCell.HorizontalAlignment = Xl.xlCenter
            xlCell = Nothing
        Next intColumn

        'レシート№列の範囲を取得
        xlRange = xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_REC), xlSheet.Cells(CELL_Y_VALUE + intItemCount - 1, CELL_X_REC))

        '番号の表示設定
        xlRange.NumberFormat = CellViewFormatClass.MakeNumberFormat(0, 0)
        xlRange.HorizontalAlignment = Xl.xlCenter
        xlRange = Nothing

        ' The quantity format takes its second argument from the ninth field (index 7) of the
        ' second header row. The amount format below uses the field after it (index 8).
        xlRange = xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), xlSheet.Cells(CELL_Y_VALUE + intItemCount - 1, CELL_X_QTY))
        '数量列の表示設定
        xlRange.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objData.HeaderList.Items(1).SubItems(7).Text))

        xlRange = xlSheet.Range(xlSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), xlSheet.Cells(CELL_Y_VALUE + intItemCount - 1, CELL_X_AMT))

        '金額列の表示設定
        xlRange.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objData.HeaderList.Items(1).SubItems(8).Text))

        '-----------------------------------------------------------------------
        'データの表示
        '-----------------------------------------------------------------------
        For intRow = 0 To intItemCount - 1
            ' The field layout depends on the source. XZ data alone gives receipt number, name,
            ' quantity and amount at indexes 0 to 3. With program data, the XZ row holds quantity
            ' and amount at indexes 1 and 2, and the name comes from the program data row at the
            ' same index, so both lists must line up row for row.
            If argStrPgmData Is Nothing Then
                'レシート№の設定
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_REC) = objData.DataSecList.Items(intRow).SubItems(0).Text
                '業務名称のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_CHAR) = objData.DataSecList.Items(intRow).SubItems(1).Text.Trim(" "c)
                '客数のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_QTY) = CreateQty(objData.DataSecList.Items(intRow).SubItems(2).Text)
                '売上のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_AMT) = CreateAmt(objData.DataSecList.Items(intRow).SubItems(3).Text)
            Else
                'レシート№の設定
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_REC) = objData.DataSecList.Items(intRow).SubItems(0).Text
                '業務名称のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_CHAR) = objPgmData.DataSecList.Items(intRow).SubItems(1).Text.Trim(" "c)
                '客数のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_QTY) = CreateQty(objData.DataSecList.Items(intRow).SubItems(1).Text)
                '売上のセット
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_AMT) = CreateAmt(objData.DataSecList.Items(intRow).SubItems(2).Text)
            End If

            '業務名称が空の場合、該当行を非表示とする
            If xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_CHAR).Value = Nothing Then
                ' A row height of 0 hides the whole row while leaving its values on the sheet.
                ' AmtTrim still reads those values, so hidden rows keep counting toward totals.
                xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_CHAR).RowHeight = 0
            End If

            '非表示データの検索処理
            If strHideData IsNot Nothing Then
                For intColumn = 0 To strHideData.Length - 1
                    ' Both sides go through Convert.ToInt32, so receipt numbers match by numeric
                    ' value, and "007" matches "7".
                    If Convert.ToInt32(objData.DataSecList.Items(intRow).SubItems(0).Text) = Convert.ToInt32(strHideData(intColumn)) Then
                        'レシート№が一致したら、該当行を非表示とする
                        xlSheet.Cells(CELL_Y_VALUE + intRow, CELL_X_CHAR).RowHeight = 0
                        ' Once the row is hidden, the remaining hide entries need no check.
                        Exit For
                    End If
                Next intColumn
            End If
        Next intRow

        '合計項目の売上を設定する
        Call AmtTrim(xlSheet, intItemCount)

        'フォントの設定
        SetFont(xlSheet, xlSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), xlSheet.Cells(CELL_Y_TITLE + intItemCount, CELL_X_AMT), False)

        '印刷ボタンの設定
        SetButtonClass.PrintButtonClass.CreateButton(xlSheet, 401, 69, "C" & 1 & ":" & "M" & intItemCount + CELL_Y_VALUE)

        '閉じるボタンの設定
        Call SetButtonClass.CloseButtonClass.CreateButton(xlSheet, 401, 110)

        '終了処理
        CreateEndSheet(xlSheet)
    End Sub

    '-----------------------------------------------------------------------
    '機能：売上金額を操作する
    '引数：argXlSheet   - (I ) エクセルシートクラス
    '　　：argItemCnt    - (I ) アイテム数
    '戻値：なし
    '-----------------------------------------------------------------------
    Private Shared Sub AmtTrim(ByVal argXlSheet As Object, ByVal argItemCnt As Integer)
        Dim arrString() As String
        Dim strDtArray() As String

        Dim i As Integer
        Dim j As Integer
        Dim intAmt As Integer

        Dim SecNoCol As Integer
        Dim strData As System.Text.StringBuilder

        '合計項目の設定処理
        arrString = IniFileClass.GetPrivateProfileStringByByteArray("FIXTTL_ADDITEM", Nothing, CUtilIniClass.FilePath)

        ' When FIXTTL_ADDITEM has no entries, every amount stays as written by ViewReport.
        If arrString IsNot Nothing AndAlso arrString.Length <> 0 Then

            ' The 1024-character buffer is reused for every key, and each GetPrivateProfileString
            ' call refills it.
            strData = New StringBuilder(1024)

            ' Each key is the receipt number of a total row, and its value is a comma-separated
            ' list of receipt numbers to add up. For example, key "20" with value "1,2,3" sums the
            ' amounts of rows 1, 2 and 3 and writes the result into row 20.
            For i = 0 To arrString.Length - 1

                '項目の設定値を取得
                IniFileClass.GetPrivateProfileString("FIXTTL_ADDITEM", arrString(i), Nothing, strData, 1024, CUtilIniClass.FilePath)

                '各文字列を配列に取り込む
                strDtArray = strData.ToString().Split(",")

                '合計用項目の設定
                '配列数分ループ
                intAmt = 0
                ' Each listed number contributes only the first row that matches it, because of
                ' the Exit For. A number with no matching row adds nothing.
                For SecNoCol = 0 To strDtArray.Length - 1
                    '行数分ループ
                    For j = 0 To argItemCnt - 1
                        'セクション№が一致したとき、その行の売上を加算
                        If Convert.ToInt32(argXlSheet.Cells(CELL_Y_VALUE + j, CELL_X_REC).Value) = Convert.ToInt32(strDtArray(SecNoCol)) Then
                            ' The amount is read back from the cell, and Convert.ToInt32 rounds
                            ' any fraction to a whole number before it is added.
                            intAmt += Convert.ToInt32(argXlSheet.Cells(CELL_Y_VALUE + j, CELL_X_AMT).Value())
                            Exit For
                        End If
                    Next j
                Next SecNoCol

                ' Every row whose receipt number equals the key gets the sum. If no row matches,
                ' the computed sum is dropped.
                For j = 0 To argItemCnt - 1
                    '売上の設定
                    If CDbl(arrString(i)) = Convert.ToInt32(argXlSheet.Cells(CELL_Y_VALUE + j, CELL_X_REC).Value) Then
                        ' The old amount is overwritten. A total row listed inside another total's
                        ' list therefore contributes its new value only if its own key was
                        ' processed earlier in the loop.
                        argXlSheet.Cells(CELL_Y_VALUE + j, CELL_X_AMT).Value = intAmt
                    End If
                Next j
            Next i
        End If

    End Sub

End Class
