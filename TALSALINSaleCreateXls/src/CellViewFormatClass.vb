''' <summary>
''' Makes the NumberFormat text of a report cell.
''' </summary>
Public Class CellViewFormatClass

    ''' <summary>
    '''  表示形式文字列作成
    ''' </summary>
    ''' <param name="argKind">0：数値・コード 1：標準 2：数量 3：金額</param>
    ''' <param name="argDecimals">小数桁数（データヘッダより）</param>
    ''' <returns>NumberFormat</returns>
    Public Shared Function MakeNumberFormat(ByVal argKind As Integer, ByVal argDecimals As Integer) As String
        Dim retStr As String

        Select Case argKind
            Case 0
                retStr = "0"
            Case 2, 3
                retStr = "#,##0"
            Case Else
                ' 標準
                Return "General"
        End Select
        If argDecimals > 0 Then
            retStr = retStr & "." & New String("0"c, argDecimals)
        End If

        Return retStr
    End Function

End Class
