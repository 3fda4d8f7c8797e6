Imports Microsoft.Office.Interop
Module JSV8TransCJSheet

    ''' <summary>
    ''' Translates the active sheet as the book command translates each sheet: its cells, shapes,
    ''' text effects and headers. With bCreateSheet the work is done on a copy placed after it,
    ''' otherwise in place after the confirmation dialog.
    ''' </summary>
    Public Sub Handler()
        Dim TKDlg As COMJSV8_TransKeikaDlg
        Dim objDialog As COMJSV8_AssertDialog
        Dim objWorksheetKai As Excel.Worksheet
        Dim l As Long
        Dim bFlag As Boolean

        TKDlg = New COMJSV8_TransKeikaDlg

        objDialog = New COMJSV8_AssertDialog

        gstrTransMode = "Sheet"

        If oExcel.Workbooks.Count = 0 Then
            MsgBox(MSG_NOSHEET, MsgBoxStyle.Critical, MSG_OB_TITLE)
            Exit Sub
        End If

        If Not TypeOf oExcel.ActiveSheet Is Excel.Worksheet Then
            MsgBox(MSG_CHART, MsgBoxStyle.Critical, MSG_OB_TITLE)
            Exit Sub
        End If

        gbCanceled = True

        l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        l = JSWordAppInitial(w_hWnd, L_Select(regDataNew.nCJJC_Sel), 2, 2)
        If l Then
            l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
            Exit Sub
        End If

        objWorksheetKai = oExcel.ActiveSheet
        If regDataNew.bCreateSheet Then
            Try
                l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                ' The copy is placed after the sheet and becomes the active sheet.
                objWorksheetKai.Copy(After:=objWorksheetKai)
                objWorksheetKai = oExcel.ActiveSheet
            Catch ex As Exception
                l = -1
                GoTo JSV8TransCJSheet_EXIT
            End Try
        ElseIf regDataNew.bDisplayAlert Then
            objDialog.ShowDialog()
            If gbCanceled Then
                l = -1
                GoTo JSV8TransCJSheet_EXIT
            End If
        End If

        TKDlg.Show()

        objWorksheetKai.Cells.Select()
        l = 0
        If CanTranslate() Then
            l = JSV8TransCJBook.JESelTransBook(TKDlg)
        End If
        oExcel.ActiveSheet.Range("A1").Select()

        ' -1 means the progress dialog was cancelled or a cell failed: the shapes and headers are
        ' left as they are and no completion message is shown.
        If l <> -1 Then
            bFlag = TransAutoShape(objWorksheetKai)
            If bFlag Then
                bFlag = TransTextEffect(objWorksheetKai)
            End If
            If bFlag Then
                bFlag = TransHeaderFooter(objWorksheetKai)
            End If
        End If

        TKDlg.Atoshimatu()

JSV8TransCJSheet_EXIT:
        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        If l <> -1 Then
            oExcel.Application.WindowState = Excel.XlWindowState.xlNormal
            MsgBox(MSG_SHEETTRANSCOMPLETE, MsgBoxStyle.Information, MSG_OB_TITLE)
        End If

        l = JSWordKjdllState(w_hWnd, L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    End Sub

End Module
