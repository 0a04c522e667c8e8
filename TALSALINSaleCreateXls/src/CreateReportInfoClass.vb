' Builds the header block of one Excel report sheet and returns it as text. CreateReportInfo
' writes the title into C2, a date into M2, an X/Z and Daily/PT type into M3 and, for Z reports, a
' settlement count into M4, then reads those cells back and joins them with line feeds. The date
' comes from CreateTime, which uses the creation time of the file named by argStrXZData; the type
' comes from CreateType and the count from CreateZCnt. Every label string is read from the shared
' CUtilIniClass tables, so those must be loaded before any call.
Imports System.Windows.Forms
Imports TALSALIN.Sale.IniFile

Public Class CreateReportInfoClass

#Region "定数宣言"

    ''' <summary>帳票名</summary>
    Private Const VIEWPOS_REPORTNAME As String = "C2"
    ''' <summary>日付</summary>
    Private Const VIEWPOS_DATE As String = "M2"
    ''' <summary>タイプ</summary>
    Private Const VIEWPOS_TYPE As String = "M3"
    ''' <summary>精算数</summary>
    Private Const VIEWPOS_SEISANCNT As String = "M4"

#End Region

#Region "帳票情報作成処理"

    ''' <summary>
    '''  帳票情報の作成
    ''' </summary>
    ''' <param name="argXlSheet">ワークシートオブジェクト</param>
    ''' <param name="argZList">リストオブジェクト</param>
    ''' <param name="argFlg">製作日表示順フラグ</param>
    ''' <param name="argStrXZData">XZデータ（Z時精算日時取得用）</param>
    ''' <param name="argStrXZ">XZ判定</param>
    ''' <param name="argStrDailyPT">Daily/PT判定</param>
    ''' <returns>帳票情報文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateReportInfo( _
                            ByVal argXlSheet As Object, _
                            ByVal argZList As ListView, _
                            ByVal argFlg As Integer, _
                            ByVal argStrXZData As String, _
                            ByVal argStrXZ As String, _
                            ByVal argStrDailyPT As String) As String

        Dim retStr As String
        Dim formatStr As String
        Dim viewArg() As Object

        With argXlSheet
            ' 帳票名設定
            .Range(VIEWPOS_REPORTNAME) = CUtilIniClass.HEADER_XZ.KeyTbl.StrTitle + _
                                         argXlSheet.Name

            ' 日付表示フォーマット設定
            .Range(VIEWPOS_DATE).NumberFormat = CellViewFormatClass.MakeNumberFormat(1, 0)
            ' 日付表示位置設定
            .Range(VIEWPOS_DATE).HorizontalAlignment = ExcelClass.Xl.xlLeft
            ' 日付情報設定
            .Range(VIEWPOS_DATE).Value = CreateTime(Nothing, argFlg, argStrXZData)

            ' タイプ表示設定
            .Range(VIEWPOS_TYPE) = CreateType(argStrXZ, argStrDailyPT)

            ' zの場合
            If argStrXZ = "Z" Then
                ' The count is taken from the fifth column of the third list row, so the list
                ' needs at least three rows with five columns or this throws. For X reports M4 is
                ' left as it was.
                .Range(VIEWPOS_SEISANCNT) = CreateZCnt(argZList.Items(2).SubItems(4).Text)
            End If

            ' フォーマット設定
            formatStr = "{1}{0}{2}{0}{3}"
            ' Index 0 is the line-feed separator used by each {0} in formatStr, and the other
            ' values are read back from the cells, so the result is date, LF, type, LF, then
            ' whatever M4 holds.
            viewArg = New Object() {vbLf, _
                                    .Range(VIEWPOS_DATE).Value, _
                                    .Range(VIEWPOS_TYPE).Value, _
                                    .Range(VIEWPOS_SEISANCNT).Value}
            '情報成形
            retStr = String.Format(formatStr, viewArg)
        End With

        Return retStr

    End Function

#End Region

#Region "Z精算数作成"

    ''' <summary>
    '''  Z精算数作成
    ''' </summary>
    ''' <param name="argStrValue">精算数</param>
    ''' <returns>作成結果</returns>
    ''' <remarks>精算数 0000～9999</remarks>
    Private Shared Function CreateZCnt(ByVal argStrValue As String) As String

        Dim retStr As String
        Dim buff As New System.Text.StringBuilder
        Dim strCnt As String

        buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrCount)
        strCnt = argStrValue
        ' FFFF yields the count label with no number.
        If strCnt <> "FFFF" Then
            ' CInt throws on text that is not a whole number. The converted value is used only for
            ' the range check, and the original text is appended, so "0042" stays "0042".
            strCnt = CStr(CInt(strCnt))
            ' A value outside 0 to 9999, such as "-1" or "10000", leaves only the label.
            If CDbl(strCnt) >= 0 And CDbl(strCnt) < 10000 Then
                buff = buff.Append(argStrValue)
            End If
        End If

        ' 結果を返す
        retStr = buff.ToString()

        Return retStr

    End Function

#End Region

#Region "時間の作成"

    ''' <summary>
    '''  時間の作成
    ''' </summary>
    ''' <param name="argStrDate">YYMMDD</param>
    ''' <param name="argFlg">表示順フラグ（0：年月日 1：日月年）</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreateTime(ByVal argStrDate As String, _
                                       ByVal argFlg As Integer, _
                                       ByVal argStrXZData As String) As Object
        Dim buff As New System.Text.StringBuilder
        Dim fileinfo As IO.FileInfo

        ' argStrDate is not read; the date shown is the local creation time of the XZ data file.
        fileinfo = New IO.FileInfo(argStrXZData)
        ' 表示順
        Select Case argFlg
            ' Parts are not zero padded, so for a file made on day 5 of month 3 the month part is
            ' "3" and the day part "5", each followed by its label.
            Case 0
                buff.Append(fileinfo.CreationTime.Year.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrYear)
                buff.Append(fileinfo.CreationTime.Month.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrMonth)
                buff.Append(fileinfo.CreationTime.Day.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrDay)
                Exit Select
            Case 1
                buff.Append(fileinfo.CreationTime.Day.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrDay)
                buff.Append(fileinfo.CreationTime.Month.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrMonth)
                buff.Append(fileinfo.CreationTime.Year.ToString())
                buff.Append(CUtilIniClass.HEADER_XZ.KeyTbl.StrYear)
                Exit Select
        End Select

        CreateTime = buff.ToString
    End Function

#End Region

#Region "帳票タイプ作成"

    ''' <summary>
    '''  帳票タイプ作成
    ''' </summary>
    ''' <param name="argStrXZ">X/Z区分</param>
    ''' <param name="argStrDailyPT">Daily/PT区分</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreateType(ByVal argStrXZ As String, ByVal argStrDailyPT As String) As String
        ' An unknown X/Z value writes the literal "XZ" and an unknown Daily/PT value writes
        ' "Daily_PT", so the cell still shows which part was not recognised.
        Dim buff As New System.Text.StringBuilder

        ' Ｘ/Ｚ区分
        Select Case argStrXZ
            Case "X"
                buff.Append(CUtilIniClass.XZ.KeyTbl.StrX)
                Exit Select
            Case "Z"
                buff.Append(CUtilIniClass.XZ.KeyTbl.StrZ)
                Exit Select
            Case Else
                buff.Append("XZ")
                Exit Select
        End Select
        ' For "Z" and "PT2" the result is StrZ, a slash, then StrPT2.
        buff.Append("/")

        ' Daily/PT区分
        Select Case argStrDailyPT
            Case "DAILY"
                buff.Append(CUtilIniClass.XZ.KeyTbl.StrDaily)
                Exit Select
            Case "PT1"
                buff.Append(CUtilIniClass.XZ.KeyTbl.StrPT1)
                Exit Select
            Case "PT2"
                buff.Append(CUtilIniClass.XZ.KeyTbl.StrPT2)
                Exit Select
            Case Else
                buff.Append("Daily_PT")
                Exit Select
        End Select

        CreateType = buff.ToString
    End Function

#End Region

End Class
