Imports TALSALIN.Sale.IniFile

''' <summary>
''' Makes the chart sheet of a report: hidden until the Graph button's macro unhides and selects it,
''' with a Back button to the data sheet and a Print button.
''' </summary>
Public Class GraphClass
    Inherits ExcelClass

    Private Const GRAPH_SHEET_SUFFIX As String = "_Graph"

    ''' <summary>グラフシート名</summary>
    Public Shared Function CreateGraphSheetName(ByVal argStrSheetName As String) As String
        Return argStrSheetName & GRAPH_SHEET_SUFFIX
    End Function

    ''' <summary>
    '''  グラフ種別取得（C_UTIL.ini [XZ_GRAPH]）
    ''' </summary>
    ''' <returns>Xl.xlCombination / Xl.xlPie、その他はグラフなし</returns>
    Public Shared Function GetGraphType(ByVal argReportId As Integer) As Integer
        Dim ret As Long = IniFileClass.GetPrivateProfileInt(CUtilIniClass.XZ_GRAPH.SEC_XZ_GRAPH, CStr(argReportId), 0, CUtilIniClass.FilePath)
        ' UINT の戻り値を符号付きに戻す
        If ret > Integer.MaxValue Then
            ret -= &H100000000L
        End If
        Return CInt(ret)
    End Function

    ''' <summary>
    '''  縦棒グラフシート作成
    ''' </summary>
    Public Shared Sub CreateGraphSheet(ByVal argXlSheet As Object, ByVal argStrSheetName As String, _
                                       ByVal argStrRange As String, ByVal argTitles() As String, _
                                       ByVal argStrInfo As String)
        Dim xlChart As Object = CreateChartSheet(argStrSheetName)

        ' 最後の２項目（数量・金額）を軸の見出しとする
        xlChart.ChartWizard(Source:=argXlSheet.Range(argStrRange), Gallery:=Xl.xlCombination, _
                            PlotBy:=2, CategoryLabels:=1, SeriesLabels:=1, HasLegend:=True, _
                            Title:=argStrSheetName & vbLf & argStrInfo, _
                            ValueTitle:=argTitles(argTitles.Length - 2), _
                            ExtraTitle:=argTitles(argTitles.Length - 1))

        EndChartSheet(argXlSheet, xlChart)
    End Sub

    ''' <summary>
    '''  円グラフシート作成（数量と金額の２つの円）
    ''' </summary>
    ''' <param name="argStrRange">項目＋数量の範囲</param>
    ''' <param name="argStrArea">項目＋金額の範囲（２エリア）</param>
    ''' <param name="argTitles">1：数量の見出し 2：金額の見出し</param>
    Public Shared Sub CreateGraphSheet_Pie(ByVal argXlSheet As Object, ByVal argStrSheetName As String, _
                                           ByVal argStrRange As String, ByVal argStrArea As String, _
                                           ByVal argTitles() As String, ByVal argStrInfo As String)
        Dim xlChart As Object = CreateChartSheet(argStrSheetName)

        xlChart.ChartWizard(Source:=argXlSheet.Range(argStrRange), Gallery:=Xl.xlPie, _
                            PlotBy:=2, CategoryLabels:=1, SeriesLabels:=1, HasLegend:=True, _
                            Title:=argTitles(1) & vbLf & argStrInfo)
        xlChart.ChartObjects.Add(400, 10, 350, 300).Chart.ChartWizard( _
                            Source:=argXlSheet.Range(argStrArea), Gallery:=Xl.xlPie, _
                            PlotBy:=2, CategoryLabels:=1, SeriesLabels:=1, HasLegend:=True, _
                            Title:=argTitles(2) & vbLf & argStrInfo)

        EndChartSheet(argXlSheet, xlChart)
    End Sub

    Private Shared Function CreateChartSheet(ByVal argStrSheetName As String) As Object
        Dim xlChart As Object = XlBook.Charts.Add()
        xlChart.Name = CreateGraphSheetName(argStrSheetName)
        Return xlChart
    End Function

    Private Shared Sub EndChartSheet(ByVal argXlSheet As Object, ByVal argXlChart As Object)
        SetButtonClass.BackButtonClass.CreateButton(argXlChart, 10, 10, argXlSheet)
        SetButtonClass.PrintButtonClass.CreateButton(argXlChart, 10, 50, Nothing)

        argXlChart.Move(after:=XlBook.Sheets(XlBook.Sheets.Count))
        argXlChart.Visible = False
        argXlSheet.Select()
    End Sub

End Class
