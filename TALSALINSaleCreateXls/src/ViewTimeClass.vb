''' <summary>
''' 機能：時間帯別VIEWレポート作成クラス
''' </summary>
''' <remarks></remarks>
Public Class ViewTimeClass
	Inherits ExcelClass

	''' <summary>
	''' Row layout: the title is on row 5 and data fills rows 6 through 5+intSecMax, so with 24
	''' sections the data runs from rows 6 to 29.
	''' </summary>
	Const CELL_Y_TITLE As Integer = 5	' タイトル行(時間帯) の行位置
	Const CELL_X_TITLE As Integer = 6 ' タイトル列
	Const CELL_Y_VALUE As Integer = 6 ' データ開始行の行位置

	Const CELL_X_REC As Integer = 6		' 時間帯列
	Const CELL_X_QTY As Integer = 7		' 数量列
	Const CELL_X_AMT As Integer = 8		' 金額列
	''' <summary>
	''' Adding this offset to the title row plus the section count puts the total row right after
	''' the last data row: 5+24+1 gives row 30.
	''' </summary>
	Const CELL_Y_TOTALLINE As Integer = 1 ' トータル行の行位置
	Const CELL_X_TOTAL As Integer = 6 ' トータル列

	' 実行関数
	Public Shared Sub ViewReport(ByVal argStrSheetName As String, ByVal argStrXZData As String, ByVal argStrPgmData As String, ByVal argStrXZ As String, ByVal argStrDailyPT As String)
		Dim objSheet As Object	' シート作成オブジェクト

		' Sheetオブジェクトを作成する
		objSheet = CreateSheet(argStrSheetName)

		' テキストファイルを読み込む
		Dim objReadEcrData As New ReadEcrDataClass
		' ReadText fills both DataSecList, which holds one item per output row, and HeaderList,
		' which supplies the decimal-place settings and report header used below.
		objReadEcrData.ReadText(argStrXZData)

		' 各種データ数
		Dim intSecMax As Integer
		' The number of sections sets every row range below: borders, formats, data rows, SUM
		' ranges, print area and graph ranges.
		intSecMax = objReadEcrData.DataSecList.Items.Count

		Dim i As Integer

		' 列幅を指定
		Dim aryWidth() As Object = {2, 2, 2, 2, 2, 15, 10, 12, 2, 2, 2, 2, 20}

		With objSheet
			' Element i sets the width of column i+1, covering columns A to M, so column F (15)
			' holds the time band, G (10) the quantity and H (12) the amount.
			For i = 0 To aryWidth.Length - 1
				.Cells(1, i + 1).ColumnWidth = aryWidth(i)
			Next
		End With

		' レポートヘッダー情報を作成する
		Dim strPrintInfo As String
		' The returned print-info string is kept and passed on to the graph sheet creation at the
		' end.
		strPrintInfo = CreateReportInfoClass.CreateReportInfo(objSheet, objReadEcrData.HeaderList, 0, argStrXZData, argStrXZ, argStrDailyPT)

		' ヘッダーフォーマット作成
		DrawLine(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_AMT)) ' 任意

		' ヘッダー行を作る
		With objSheet.Range(objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT))

			' ボーダースタイルを適用
			With .Borders(Xl.xlBottom)
				' A double line under the title cells F to H separates the labels from the data.
				.LineStyle = Xl.xlDouble
			End With

		End With

		Dim objRange As Object

		' トータル行を作る
		objRange = objSheet.Range(objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_TOTAL), objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_AMT))

		' ボーダースタイルを適用
		With objRange.Borders(Xl.xlTop)
			' A double line on top of the total row separates it from the last data row.
			.LineStyle = Xl.xlDouble
		End With

		Dim strHeader() As String
		' The labels for list item 19 are written left to right from column F. The same id 19
		' selects the graph type further down.
		strHeader = (New IniFile.ListItemClass).GetListItem(19)

		' タイトル行を作る
		For i = 0 To strHeader.Length - 1
			objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + i).Value = strHeader(i)
			objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE + i).HorizontalAlignment = Xl.xlCenter
		Next

		' The total row's SUM formulas run from row 6 to CELL_Y_TITLE+intSecMax, which is exactly
		' the last data row.
		With objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_TOTAL)
			.HorizontalAlignment = Xl.xlCenter
			.Value = IniFile.CUtilIniClass.LISTITEM_XZ.KeyTbl.StrTotal
		End With

		Dim objCell As Object

		' フォーマットを設定する
		' 時間帯列
		objCell = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_TITLE), objSheet.Cells(CELL_Y_VALUE + intSecMax - 1, CELL_X_TITLE))

		' 書式設定
		objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(1, 0) ' 標準
		' 水平位置を［中央］にする
		objCell.HorizontalAlignment = Xl.xlCenter

		' 数量列
		objCell = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY), objSheet.Cells(CELL_Y_VALUE + intSecMax - 1, CELL_X_QTY))

		' 書式設定
		objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objReadEcrData.HeaderList.Items(1).SubItems(7).Text))

		' 金額列
		objCell = objSheet.Range(objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT), objSheet.Cells(CELL_Y_VALUE + intSecMax - 1, CELL_X_AMT))

		' 書式設定
		objCell.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objReadEcrData.HeaderList.Items(1).SubItems(8).Text))

		' データ行を作る
		With objSheet
			' Section i goes to row 6+i. Sub-items 0, 1 and 2 hold the time band id, the quantity
			' and the amount.
			For i = 0 To intSecMax - 1
				' The numeric id is turned into a one-hour band label by MakeTimeZone.
				.Cells(CELL_Y_VALUE + i, CELL_X_REC) = MakeTimeZone(0, CInt(objReadEcrData.DataSecList.Items(i).SubItems(0).Text))		' 時間帯
				.Cells(CELL_Y_VALUE + i, CELL_X_QTY) = ExcelClass.CreateQty(objReadEcrData.DataSecList.Items(i).SubItems(1).Text)		' 数量
				.Cells(CELL_Y_VALUE + i, CELL_X_AMT) = ExcelClass.CreateAmt(objReadEcrData.DataSecList.Items(i).SubItems(2).Text)		' 売上金額

			Next

		End With

		' 各列にトータルをだす
		' 数量列
		With objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_QTY)

			' 書式設定
			.NumberFormat = CellViewFormatClass.MakeNumberFormat(2, CInt(objReadEcrData.HeaderList.Items(1).SubItems(7).Text))

			' 計算式の入力
			.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_QTY).Address, objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_QTY).Address)

		End With

		' 金額
		With objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_AMT)

			' 書式設定
			.NumberFormat = CellViewFormatClass.MakeNumberFormat(3, CInt(objReadEcrData.HeaderList.Items(1).SubItems(8).Text))

			' 計算式の入力
			.Value = String.Format("=SUM({0}:{1})", objSheet.Cells(CELL_Y_VALUE, CELL_X_AMT).Address, objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_AMT).Address)

		End With

		' フォントを設定する
		SetFont(objSheet, objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE), objSheet.Cells(CELL_Y_TITLE + intSecMax + CELL_Y_TOTALLINE, CELL_X_AMT), False)

		'ボタン印刷
		SetButtonClass.PrintButtonClass.CreateButton(objSheet, 376, 69, String.Format("C{0}:M{1}", 1, intSecMax + 6))	'印刷するシート範囲は、タイトル行からトータル行まで
		' The print button above prints C1 through M(intSecMax+6), which ends at the total row.
		' The graph and close buttons are stacked below it at the same x position.
		SetButtonClass.GraphButtonClass.CreateButton(objSheet, 376, 110)
		SetButtonClass.CloseButtonClass.CreateButton(objSheet, 376, 150)

		CreateEndSheet(objSheet)

		' 上で作成したシートをグラフシートとして作成します
		Dim strGraphRange As String, strQtyRange As String
		Dim strGraphArea As String
		' Only the combination and pie graph types produce a graph sheet; any other type leaves
		' just the table sheet.
		If GraphClass.GetGraphType(19) = Xl.xlCombination Then

			' The range covers the title row through the last data row in columns F to H, so the
			' total row is left out. With 24 sections it is $F$5:$H$29.
			strGraphRange = String.Format("{0}:{1}", objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_AMT).Address)

			' グラフシートを作成する
			GraphClass.CreateGraphSheet(objSheet, argStrSheetName, strGraphRange, strHeader, strPrintInfo)

		ElseIf GraphClass.GetGraphType(19) = Xl.xlPie Then
			' 円グラフ
			strQtyRange = String.Format("{0}:{1}", objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_QTY).Address)

			' Two separate areas joined by a comma pair the time band column with the amount
			' column, for example "$F$5:$F$29, $H$5:$H$29".
			strGraphArea = String.Format("{0}:{1}, {2}:{3}", _
																 objSheet.Cells(CELL_Y_TITLE, CELL_X_TITLE).Address, _
																 objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_TITLE).Address, _
																 objSheet.Cells(CELL_Y_TITLE, CELL_X_AMT).Address, _
																 objSheet.Cells(CELL_Y_TITLE + intSecMax, CELL_X_AMT).Address)

			' 円グラフシートを作成する
			GraphClass.CreateGraphSheet_Pie(objSheet, argStrSheetName, strQtyRange, strGraphArea, strHeader, strPrintInfo)

		End If

	End Sub

	'***************************************************************************************
	' 機能：時間帯作成関数
	' 備考：
	' 戻値：String  生成文字列
	' 引数：[I/ ]argFlg   As Integer	 フラグ（0：時間帯）
	' 　　：[I/ ]argId    As Integer	 時間帯情報
	'***************************************************************************************
	Private Shared Function MakeTimeZone(ByVal argFlg As Integer, ByVal argId As Integer) As String
		' Only flag 0 sets the two bounds. For any other flag they stay unassigned and format as
		' empty, leaving just " - ".
		Dim mzone1 As String, mzone2 As String

		'時間帯の作成
		If argFlg = 0 Then
			' argId is the end hour of the band, so argId 9 gives "08:00 - 09:00" and argId 1
			' gives "00:00 - 01:00".
			mzone1 = String.Format("{0:00}:00", argId - 1)
			mzone2 = String.Format("{0:00}:00", argId)
		End If

		'文字列を生成
		Return String.Format("{0} - {1}", mzone1, mzone2)
	End Function

End Class
