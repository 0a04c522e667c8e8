' Builds one worksheet from a text data file read by ReadEcrDataClass. The sheet holds a header
' block, then a bordered table with a title row, one row per data record, and a total row. It also
' adds print and close buttons. Every row position is derived from the record count and the CELL_
' constants, so the borders, formats, SUM formulas and print area all move together. The quantity
' and amount formats depend on numeric text in the second header row.
Imports TALSALIN.Sale.IniFile

Public Class ViewPluClass
   Inherits ExcelClass

	''' <summary>
	''' Title row 5; data starts on row 6, so with intRecCnt rows the last data row is
	''' CELL_Y_TITLE + intRecCnt and the total row is one below it.
	''' </summary>
	Const CELL_Y_TITLE = 6 - 1
	''' <summary>
	''' Column F serves both as the first title column and as the record column, and the table spans
	''' columns F through I.
	''' </summary>
	Const CELL_X_TITLE = 6

   ''' <summary>
   ''' The first data row is row 6, directly under the title row.
   ''' </summary>
   Const CELL_Y_VALUE = 7 - 1

   Const CELL_X_REC = 6

	Const CELL_X_CHAR = 7
	Const CELL_X_QTY = 8
	Const CELL_X_AMT = 9

	''' <summary>
	''' The total row is 1 below the last data row.
	''' </summary>
	Const CELL_Y_TOTALLINE = 1
	Const CELL_X_TOTAL = 7

	Public Shared Sub ViewReport(ByVal argStrSheetName As String, ByVal argStrXZData As String, ByVal argStrPgmData As String, ByVal argStrXZ As String, ByVal argStrDailyPT As String)
		Dim objSheet As Object
		Dim objRange As Object
      Dim L As Integer
      Dim intRecCnt As Integer
      Dim ItemList() As String
      Dim objCell As Object

      objSheet = CreateSheet(argStrSheetName)
      Dim objReadEcrData As New ReadEcrDataClass()
      ' テキストファイルを読み込む
      objReadEcrData.ReadText(argStrXZData)
      ' Every row position below is derived from intRecCnt. For example, 3 records give data rows
      ' 6 to 8 and a total row at 9.
      intRecCnt = objReadEcrData.DataSecList.Items.Count

      ' Entry L sets the width of column L + 1, so the 13 entries cover columns A through M, the
      ' right edge of the print area.
      Dim arrWidth() As Object = {2, 2, 2, 2, 2, 6.25, 15, 10, 12, 2, 2, 2, 20}
		For L = 0 To arrWidth.Length - 1
         objSheet.Cells(1, L + 1).ColumnWidth = arrWidth(L)
      Next L


		CreateReportInfoClass.CreateReportInfo(objSheet, objReadEcrData.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

      ' 罫線の描画
      DrawLine(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_AMT))
      objSheet.Range(objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT)).Borders(Xl.xlBottom).LineStyle = Xl.xlDouble

      DrawLine(objSheet, objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_TOTAL), objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_AMT))
      objSheet.Range(objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_TOTAL), objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_AMT)).Borders(Xl.xlTop).LineStyle = Xl.xlDouble

      ' Each returned title fills one column from F rightwards, so the list length decides how far
      ' the titles extend.
      ItemList = (New ListItemClass).GetListItem(14)
      ' タイトルのセット
      For L = 0 To ItemList.Length - 1
         objCell = objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + L)
         objCell.Value = ItemList(L)
         objCell.HorizontalAlignment = Xl.xlCenter
         objCell = Nothing
      Next L

      ' 合計タイトルのセット
      objCell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_TOTAL)
      objCell.HorizontalAlignment = Xl.xlCenter
      objCell.Value = CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTotal
      objCell = Nothing

      ' Only the record column of the data rows gets MakeNumberFormat(0, 0) and centring.
      objRange = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_TITLE), objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_TITLE))
      objCell = objRange
      ' 列の表示形式を設定
      objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(0, 0)
      objCell.HorizontalAlignment = Xl.xlCenter
      objCell = Nothing

      ' The quantity and amount formats take their second argument from fields 7 and 8 of header
      ' row 1. CInt throws if that text is not numeric. The total cells reuse the same arguments,
      ' so their format matches the data.
      objRange = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_QTY))
      objCell = objRange
      ' 列の表示形式を設定
      objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objReadEcrData.HeaderList.Items(1).SubItems(7).Text))
      objCell = Nothing

      objRange = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), objSheet.Cells(CELL_Y_VALUE + intRecCnt - 1, CELL_X_AMT))
      objCell = objRange
      ' 列の表示形式を設定
      objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objReadEcrData.HeaderList.Items(1).SubItems(8).Text))
      objCell = Nothing

      ' データの表示
      For L = 0 To intRecCnt - 1
         ' Fields 0, 1, 5 and 6 of each record go to columns F, G, H and I. Quantity and amount
         ' values pass through CreateQty and CreateAmt first.
         objSheet.Cells(CELL_Y_VALUE + L, CELL_X_REC) = objReadEcrData.DataSecList.Items(L).SubItems(0).Text
         objSheet.Cells(CELL_Y_VALUE + L, CELL_X_CHAR) = objReadEcrData.DataSecList.Items(L).SubItems(1).Text
			objSheet.Cells(CELL_Y_VALUE + L, CELL_X_QTY) = CreateQty(objReadEcrData.DataSecList.Items(L).SubItems(5).Text)
			objSheet.Cells(CELL_Y_VALUE + L, CELL_X_AMT) = CreateAmt(objReadEcrData.DataSecList.Items(L).SubItems(6).Text)
      Next L

		' With 3 records this cell, H9, gets =SUM($H$6:$H$8), because Address returns absolute
		' references.
		objCell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_QTY)
      objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objReadEcrData.HeaderList.Items(1).SubItems(7).Text))
      ' The sum ends at CELL_Y_TITLE + intRecCnt, which is the last data row.
      objCell.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY).Address, objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_QTY).Address)
      objCell = Nothing

		objCell = objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_AMT)
      objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objReadEcrData.HeaderList.Items(1).SubItems(8).Text))
      objCell.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT).Address, objSheet.Cells(CELL_Y_TITLE + intRecCnt, CELL_X_AMT).Address)
      objCell = Nothing

      ' The font is set over the whole table, from the title row through the total row in columns
      ' F to I.
      SetFont(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intRecCnt + CELL_Y_TOTALLINE, CELL_X_AMT), False)

		' intRecCnt + 6 is the total row, so the print area runs from row 1 through the totals.
		SetButtonClass.PrintButtonClass.CreateButton(objSheet, 401, 69, String.Format("C{0}:M{1}", 1, intRecCnt + 6))
		SetButtonClass.CloseButtonClass.CreateButton(objSheet, 401, 110)


		' The sheet is finished only after all cells, formats and buttons are in place.
		CreateEndSheet(objSheet)
   End Sub

End Class
