Imports Microsoft.Win32

''' <summary>
''' Holds one Excel instance and one workbook in shared fields, so only one report book can be built
''' at a time. StartExcel and CreateBook must run before any sheet call.
''' </summary>
Public Class ExcelClass

#Region "定数定義"

    ''' <summary>
    ''' Excel定数定義
    ''' </summary>
    Public Enum Xl
        ''' <summary>
        ''' These values match Excel's own constants, so late-bound calls can use them without an
        ''' interop reference.
        ''' </summary>
        xlCombination = -4111
        xlPie = 5
        xlNone = -4142
        xlLeft = -4131
        xlRight = -4152
        xlTop = -4160
        xlBottom = -4107
        xlThin = 2
        xlAutomatic = -4105
        xlDouble = -4119
        xlLineStyleNone = -4142
        xlCenter = -4108
    End Enum

#End Region

#Region "変数宣言"

    ''' <summary>Excel</summary>
    Public Shared XlApp As Object
    ''' <summary>Excel.Book</summary>
    Public Shared XlBook As Object

#End Region

#Region "メソッド"

    ''' <summary>
    '''  Excelインストールチェック
    ''' </summary>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Public Shared Function InstCheck() As Boolean
        ' Any registry error skips ahead with ret still False, so an unreadable key counts as not
        ' installed.
        On Error Resume Next
        Dim regKey As RegistryKey
        Dim ret As Boolean = False
        ' レジストリキー検索
        regKey = Registry.LocalMachine.OpenSubKey("Software\Classes\Excel.Application", False)
        ' Only the key's existence is checked. It is opened read-only and closed at once.
        If regKey Is Nothing Then
            ret = False
        Else
            ret = True
            regKey.Close()
        End If
        Return ret
    End Function

    ''' <summary>
    '''   Excel起動処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub StartExcel()

        '９７で作成すると、９７以降で動作する
        XlApp = CreateObject("Excel.Application")
        '表示
        XlApp.Application.Visible = True
        '新しいブック作成時のシート数
        XlApp.Application.SheetsInNewWorkbook = 1

    End Sub

    ''' <summary>
    '''  エクセルブックの作成
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CreateBook()

        'ブックを再作成する
        ' The book starts with one sheet because StartExcel set SheetsInNewWorkbook.
        XlBook = XlApp.Application.Workbooks.Add

    End Sub


    ''' <summary>
    '''  Excelのキャプションを取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetCaption() As String

        Dim retStr As String = XlApp.Caption

        Return retStr

    End Function

    ''' <summary>
    '''  ブックを閉じる
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CloseBook(ByVal argCloseFlg As Boolean)

        ' When argCloseFlg is False the book stays open for the user and only the shared reference
        ' is dropped.
        If XlBook IsNot Nothing And argCloseFlg Then
            'ファイルが選択されている場合
            XlBook.Close()
        ElseIf XlBook IsNot Nothing Then
            'ダミーシート
            XlApp.worksheets("sheet1").Visible = False
            ' Sheet index 2 must exist, so the book needs at least two sheets. Excel will not hide
            ' its last visible sheet, so another sheet must stay visible once sheet1 is hidden.
            XlBook.Sheets(2).Visible = True
            XlBook.Sheets(2).Select()
        End If
        'ブック解放
        XlBook = Nothing

    End Sub

    ''' <summary>
    '''  Excel終了
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CloseExcel(ByVal argCloseFlg As Boolean)
        ' When argCloseFlg is False Excel keeps running and only the reference is released.
        If XlApp IsNot Nothing And argCloseFlg Then
            XlApp.Application.Quit
        End If
        'Excel解放
        XlApp = Nothing
    End Sub

    ''' <summary>
    '''  新しいシートの作成
    ''' </summary>
    ''' <returns>ワークシートオブジェクト</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateSheet(ByVal argStrName As String) As Object

        Dim XlSheet As Object

        XlSheet = XlBook.Worksheets.Add
        ' The added sheet becomes the active one. Screen updating stays off until CreateEndSheet
        ' runs.
        With XlSheet

            'シート名称設定
            .Name = argStrName
            '可視
            .Visible = True
            '変更の再描画
            .Application.ScreenUpdating = False

        End With

        CreateSheet = XlSheet

    End Function

    ''' <summary>
    '''  最終シート作成
    ''' </summary>
    ''' <param name="argXlSheet">ワークシートオブジェクト</param>
    ''' <remarks></remarks>
    Public Shared Sub CreateEndSheet(ByVal argXlSheet As Object)

        With argXlSheet

            ' Worksheets.Add inserts each new sheet before the active one, so this moves the given
            ' sheet to the end of the book. CreateSheet leaves screen updating off and this turns
            ' it back on, so call it after the last CreateSheet.
            .Move(after:=XlBook.Worksheets(XlBook.Worksheets.Count))
            ' 再描画をONにする
            .Application.ScreenUpdating = True
            .Range("A1").Select()

        End With

    End Sub

    ''' <summary>
    '''  罫線設定
    ''' </summary>
    ''' <param name="argXlSheet">ワークシートオブジェクト</param>
    ''' <param name="argStart">開始位置</param>
    ''' <param name="argEnd">終端位置</param>
    ''' <remarks></remarks>
    Public Shared Sub DrawLine(ByVal argXlSheet As Object, _
                               ByVal argStart As Object, _
                               ByVal argEnd As Object)

        With argXlSheet.Range(argStart, argEnd)
            ' 左罫線
            .Borders(Xl.xlLeft).Weight = Xl.xlThin
            .Borders(Xl.xlLeft).ColorIndex = Xl.xlAutomatic
            ' 右罫線
            .Borders(Xl.xlRight).Weight = Xl.xlThin
            .Borders(Xl.xlRight).ColorIndex = Xl.xlAutomatic
            ' 上罫線
            .Borders(Xl.xlTop).Weight = Xl.xlThin
            .Borders(Xl.xlTop).ColorIndex = Xl.xlAutomatic
            ' 下罫線
            .Borders(Xl.xlBottom).Weight = Xl.xlThin
            .Borders(Xl.xlBottom).ColorIndex = Xl.xlAutomatic
        End With

    End Sub

    ''' <summary>
    '''  フォント設定
    ''' </summary>
    ''' <param name="argXlSheet">ワークシートオブジェクト</param>
    ''' <param name="argStart">開始位置</param>
    ''' <param name="argEnd">終端位置</param>
    ''' <remarks></remarks>
    Public Shared Sub SetFont(ByVal argXlSheet As Object, _
                              ByVal argStart As Object, _
                              ByVal argEnd As Object, _
                              Optional ByVal argFlg As Boolean = False)
        Dim XlFont As Object

        With argXlSheet.Range(argStart, argEnd)
            ' フォント種別設定
            XlFont = .Font
            XlFont.Name = "ＭＳ Ｐゴシック"
            XlFont.Size = 9

            ' When argFlg is True only the name and size change, and the existing style, underline
            ' and colour stay.
            If argFlg = False Then
                XlFont.FontStyle = "標準"
                XlFont.Underline = Xl.xlNone
                XlFont.ColorIndex = Xl.xlAutomatic
            End If
        End With

    End Sub

    ''' <summary>
    '''  数量フォーマット文字列作成
    ''' </summary>
    ''' <param name="argSrc">文字列（値）</param>
    ''' <returns>文字列変換値</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateQty(ByVal argSrc As String) As Object
        Dim retStr As Object

        ' 要素のMAX1桁目にpoint設定
        argSrc = argSrc.ToUpper()
        If argSrc.StartsWith("F") Then
            ' TrimStart removes every leading F, so "FF7" also gives "-07". The digits are padded to
            ' two, so the point stays after the minus sign.
            argSrc = String.Format("-{0}", argSrc.TrimStart("F"c).PadLeft(2, "0"c))
        End If
        ' Puts a point before the last two characters, so "F12345" becomes "-12345" and then
        ' "-123.45", "F5" becomes "-.05", and "0500" becomes "05.00". Text shorter than two
        ' characters makes Insert throw.
        retStr = argSrc.Insert(argSrc.Length - 2, ".")

        Return retStr

    End Function

    ''' <summary>
    '''  金額フォーマット変換
    ''' </summary>
    ''' <param name="argSrc">文字列変換値</param>
    ''' <returns>フォーマット値</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateAmt(ByVal argSrc As String) As Object
        Dim retStr As Object

        argSrc = argSrc.ToUpper()
        If argSrc.StartsWith("F") Then
            argSrc = String.Format("-{0}", argSrc.TrimStart("F"c))
        End If
        ' Uses the same sign handling as CreateQty but adds no point, so "F500" gives "-500".
        retStr = argSrc

        Return retStr

    End Function

#End Region

End Class
