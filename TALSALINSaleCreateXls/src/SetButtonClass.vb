' Adds buttons to Excel worksheets and generates the VBA macros they run when clicked. Each nested
' class's CreateButton first calls the shared SetButton, which draws, names and labels a button
' and leaves it as the Excel selection. The caller then sets OnAction on XlApp.selection, so no
' other selection may happen between those two steps. LoadMacro then adds a new standard module to
' XlBook's VB project containing a Private Sub named sheet name, underscore, button name, the same
' name OnAction points at.
Imports TALSALIN.Sale.IniFile

Public Class SetButtonClass
    Inherits ExcelClass

    ''' <summary>
    ''' Type code passed to VBComponents.Add; 1 is vbext_ct_StdModule, so each macro gets a standard
    ''' module rather than a class or form module.
    ''' </summary>
    Private Const VBEXT_CT_STDMODULE As Integer = 1 '標準モジュール
    ''' <summary>
    ''' Button size in points, used by both creation branches of SetButton.
    ''' </summary>
    Private Const BTNSIZE_WIDTH As Integer = 50
    Private Const BTNSIZE_HEIGHT As Integer = 27

    Public Class CloseButtonClass

        Private Const BTNNAME As String = "Close_Button"

        ''' <summary>
        ''' The sheet name prefixes the macro name so buttons on different sheets get different
        ''' procedures, e.g. sheet "Sales" gives "Sales_Close_Button".
        ''' </summary>
        Public Shared Function CreateButton(ByVal argXlSheet As Object, ByVal argX As Integer, ByVal argY As Integer)
            SetButton(argXlSheet, argX, argY, BTNNAME, CUtilIniClass.XLSBUTTON_XZ.KeyTbl.StrClose)
            ' Works only because SetButton left the new button selected; OnAction must name the
            ' procedure that LoadMacro generates below.
            XlApp.selection.OnAction = String.Format("{0}_{1}", argXlSheet.Name, BTNNAME)

            '-------------------------------------------------------------------------------
            '　マクロの設定（マクロシートに登録）
            '-------------------------------------------------------------------------------
            LoadMacro(argXlSheet.Name, String.Format("{0}_{1}", argXlSheet.Name, BTNNAME))
        End Function

        ''' <summary>
        ''' The generated macro turns DisplayAlerts off so Application.Quit closes Excel without a
        ''' save prompt.
        ''' </summary>
        Private Shared Sub LoadMacro(ByVal argStrName As String, ByVal argBtnName As String)
            Dim objVBComp As Object
            Dim xVBComponent As Object
            Dim strMacro As String
            xVBComponent = XlBook.VBProject.VBComponents
            ' Each call adds a fresh module, so every created button carries its own module.
            objVBComp = xVBComponent.Add(VBEXT_CT_STDMODULE)

            strMacro = "Private sub " & argBtnName & "()" & vbCr &
                "   Application.DisplayAlerts = False" & vbCr &
                "   Application.QUIT" & vbCr &
                "End sub"

            objVBComp.codemodule.addfromstring(strMacro)
        End Sub

    End Class

    Public Class BackButtonClass

        Private Const BTNNAME As String = "Back_Button"


        ''' <summary>
        ''' Only the Name of argStrBackSheet is used, read once here and embedded as a literal, so
        ''' renaming that sheet later leaves the macro pointing at the old name.
        ''' </summary>
        Public Shared Function CreateButton(ByVal argXlSheet As Object, ByVal argX As Integer, ByVal argY As Integer, ByVal argStrBackSheet As Object)
            SetButton(argXlSheet, argX, argY, BTNNAME, CUtilIniClass.XLSBUTTON_XZ.KeyTbl.StrBack)
            XlApp.selection.OnAction = String.Format("{0}_{1}", argXlSheet.Name, BTNNAME)

            '-------------------------------------------------------------------------------
            '　マクロの設定（マクロシートに登録）
            '-------------------------------------------------------------------------------
            LoadMacro(String.Format("{0}_{1}", argXlSheet.Name, BTNNAME), argStrBackSheet)
        End Function

        ''' <summary>
        ''' Unlike the other LoadMacro methods, the first argument here is already the full macro
        ''' name and the second is the target sheet.
        ''' </summary>
        Private Shared Sub LoadMacro(ByVal argBtnName As String, ByVal argStrBackSheet As Object)
            Dim objVBComp As Object
            Dim xVBComponent As Object
            Dim strMacro As String
            xVBComponent = XlBook.VBProject.VBComponents
            objVBComp = xVBComponent.Add(VBEXT_CT_STDMODULE)

            ' The target sheet is made visible before Select, because Excel cannot select a hidden
            ' sheet.
            strMacro = "Private sub " & argBtnName & "()" & vbCr &
                "    Sheets(""" + argStrBackSheet.Name + """).Visible = True" & vbCr &
                "    Sheets(""" + argStrBackSheet.Name + """).Select" & vbCr &
                "End Sub"

            objVBComp.codemodule.addfromstring(strMacro)
        End Sub

    End Class

    Public Class PrintButtonClass
        Private Const BTNNAME As String = "PrintOut_Button"

        ''' <summary>
        ''' argCell is a range address; Nothing picks the overload that previews the whole active
        ''' sheet, a string picks the one that sets a temporary print area.
        ''' </summary>
        Public Shared Function CreateButton(ByVal argXlSheet As Object, ByVal argX As Integer, ByVal argY As Integer, ByVal argCell As String)
            SetButton(argXlSheet, argX, argY, BTNNAME, CUtilIniClass.XLSBUTTON_XZ.KeyTbl.StrPrint)
            XlApp.selection.OnAction = String.Format("{0}_{1}", argXlSheet.Name, BTNNAME)

            '-------------------------------------------------------------------------------
            '　マクロの設定（マクロシートに登録）
            '-------------------------------------------------------------------------------
            '２）印刷プレビューボタン
            If argCell Is Nothing Then
                LoadMacro(argXlSheet.Name, String.Format("{0}_{1}", argXlSheet.Name, BTNNAME))
            Else
                LoadMacro(argXlSheet.Name, String.Format("{0}_{1}", argXlSheet.Name, BTNNAME), argCell)
            End If
        End Function

        '----------------------------------------------------------------------
        '　 機能：印刷範囲未設定による印刷マクロの設定
        '----------------------------------------------------------------------
        Private Shared Sub LoadMacro(ByVal argStrName As String, ByVal argBtnName As String, ByVal argCell As String)
            Dim objVBComp As Object
            Dim xVBComponent As Object
            Dim strMacro As String
            Dim strMsg As String

            ' The message text is fetched now and baked into the macro as a quoted literal, so it
            ' is fixed when the button is created.
            strMsg = New MessageClass().GetMessage(0, MessageClass.ErrNumber.PrinterError)

            xVBComponent = XlBook.VBProject.VBComponents
            objVBComp = xVBComponent.Add(VBEXT_CT_STDMODULE)

            ' Clears PrintArea, sets it to argCell (e.g. "A1:H40"), previews, returns to A1 and
            ' clears PrintArea again, leaving the sheet with no print area afterwards. Any error,
            ' such as a failed preview, jumps to the handler, which shows the message with the
            ' sheet name as the box title.
            strMacro = "Private sub " & argBtnName & "()" & vbCr &
            "    On Error GoTo NOPRTMSG1" & vbCr & _
            "    ActiveSheet.PageSetup.PrintArea = """"" & vbCr & _
            "    ActiveSheet.PageSetup.PrintArea = """ & argCell & """" & vbCr & _
            "    ActiveSheet.PrintPreview" & vbCr & _
            "    Range(""A1"").Select" & vbCr & _
            "    ActiveSheet.PageSetup.PrintArea = """"" & vbCr & _
            "    Exit Sub" & vbCr & _
            "NOPRTMSG1:" & vbCr & _
            "    Msg = """ & strMsg & """" & vbCr & _
            "    tmp = MsgBox(Msg, vbOKOnly + vbCritical, """ & argStrName & """)" & vbCr & _
            "    Range(""A1"").Select" & vbCr & _
            "End Sub"

            objVBComp.codemodule.addfromstring(strMacro)

        End Sub

        '----------------------------------------------------------------------
        '　 機能：グラフなしによる印刷マクロの設定
        '----------------------------------------------------------------------
        Private Shared Sub LoadMacro(ByVal argStrName As String, ByVal argBtnName As String)
            Dim objVBComp As Object
            Dim xVBComponent As Object
            Dim strMacro As String
            Dim strMsg As String

            strMsg = New MessageClass().GetMessage(0, MessageClass.ErrNumber.PrinterError)

            xVBComponent = XlBook.VBProject.VBComponents
            objVBComp = xVBComponent.Add(VBEXT_CT_STDMODULE)

            ' Previews the active sheet as it stands with no print area change; on error the same
            ' message box is shown.
            strMacro = "Private sub " & argBtnName & "()" & vbCr &
            "    On Error GoTo NOPRTMSG2" & vbCr & _
            "    ActiveSheet.PrintPreview" & vbCr & _
            "    Exit Sub" & vbCr & _
            "NOPRTMSG2:" & vbCr & _
            "    Msg = """ & strMsg & """" & vbCr & _
            "    tmp = MsgBox(Msg, vbOKOnly + vbCritical, """ & argStrName & """)" & vbCr & _
            "End Sub"

            objVBComp.codemodule.addfromstring(strMacro)

        End Sub

    End Class

    Public Class GraphButtonClass
        Private Const BTNNAME As String = "Graph_Button"


        Public Shared Function CreateButton(ByVal argXlSheet As Object, ByVal argX As Integer, ByVal argY As Integer)
            SetButton(argXlSheet, argX, argY, BTNNAME, CUtilIniClass.XLSBUTTON_XZ.KeyTbl.StrGraph)

            '-------------------------------------------------------------------------------
            '　マクロの設定（マクロシートに登録）
            '-------------------------------------------------------------------------------
            XlApp.selection.OnAction = String.Format("{0}_{1}", argXlSheet.Name, BTNNAME)
            ' The macro name matches the OnAction set just above.
            LoadMacro(argXlSheet.Name, String.Format("{0}_{1}", argXlSheet.Name, BTNNAME))

        End Function

        Private Shared Sub LoadMacro(ByVal argStrName As String, ByVal argBtnName As String)
            Dim objVBComp As Object
            Dim xVBComponent As Object
            Dim strMacro As String

            Dim s_Graph_Sheet As String
            ' The graph sheet's name is computed from this sheet's name at generation time and
            ' embedded in the macro.
            s_Graph_Sheet = GraphClass.CreateGraphSheetName(argStrName)

            xVBComponent = XlBook.VBProject.VBComponents
            objVBComp = xVBComponent.Add(VBEXT_CT_STDMODULE)

            ' Chr(34) is the double quote, producing Sheets("name"); as in the back button,
            ' visibility is set before Select.
            strMacro = "Private sub " & argBtnName & "()" & vbCr &
                "    Sheets(" & Chr(34) & s_Graph_Sheet & Chr(34) & ").Visible = True" & vbCr &
                "    Sheets(" & Chr(34) & s_Graph_Sheet & Chr(34) & ").Select" & vbCr &
                "End Sub"

            objVBComp.codemodule.addfromstring(strMacro)

        End Sub

    End Class

    ''' <summary>
    ''' Places a button at argX, argY in points from the sheet's top-left and leaves it selected,
    ''' which every CreateButton relies on when it sets OnAction.
    ''' </summary>
    Public Shared Sub SetButton(ByVal argXlSheet As Object, ByVal argX As Integer, ByVal argY As Integer, ByVal argStrBtnName As String, ByVal argStrBtnText As String)
        Dim new_button
        Dim xlSelec

        ' Val reads the leading number of the version string, e.g. "11.0" gives 11 and takes the
        ' AddFormControl path, "16.0" gives 16 and takes Buttons.Add.
        If Val(XlApp.Application.Version) < 12 Then

            '0 = xlButtonControl
            new_button = argXlSheet.Shapes.AddFormControl(0, argX, argY, BTNSIZE_WIDTH, BTNSIZE_HEIGHT)
            new_button.Name = argStrBtnName
            ' Selecting by name puts the new shape into XlApp.selection so its caption and
            ' properties can be set through it.
            argXlSheet.Shapes(argStrBtnName).Select()
            xlSelec = XlApp.selection
            xlSelec.Characters.Text = argStrBtnText
            ' Placement 3 is xlFreeFloating, so the button neither moves nor resizes with the
            ' cells under it.
            xlSelec.Placement = 3
            ' Keeps the button out of printouts and previews, including those from the print
            ' button's macro.
            xlSelec.PrintObject = False

            ' Drops the reference to the selection's COM object.
            xlSelec = Nothing

        Else
            ' Buttons.Add returns the new button and Select makes it the selection, giving the
            ' same selection state as the other branch.
            argXlSheet.Buttons.Add(argX, argY, BTNSIZE_WIDTH, BTNSIZE_HEIGHT).Select()
            xlSelec = XlApp.selection
            '-------------------------------------------------------------------------------
            '　ボタン名設定
            '-------------------------------------------------------------------------------
            xlSelec.Name = argStrBtnName
            '-------------------------------------------------------------------------------
            '　ボタンテキスト設定
            '-------------------------------------------------------------------------------
            xlSelec.Characters.Text = argStrBtnText
            '-------------------------------------------------------------------------------
            '　ボタン表示位置設定（Centerがビットシフト値：3）
            '-------------------------------------------------------------------------------
            xlSelec.Placement = 3
            '-------------------------------------------------------------------------------
            '　印刷対象プロパティ（falseは非印刷）
            '-------------------------------------------------------------------------------
            xlSelec.PrintObject = False
            '-------------------------------------------------------------------------------
            '　ボタンフォントサイズ設定
            '-------------------------------------------------------------------------------
            xlSelec.Font.Size = 11


            ' Font size is set only in this branch; the older-version branch keeps Excel's
            ' default.
            xlSelec = Nothing
        End If

    End Sub

End Class
