Option Strict On
Option Explicit On

'*******************************
'   プリント範囲入力画面（ホストから渡される画面定義で項目を組み立てる）
'*******************************
Public Class Frmプリント範囲
    Inherits Form

    'e は項目番号（ConKey01..23）、ファンクションキーの枠番号、またはボックス番号（1..8）
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    Public CntHP As New CntHP
    Public CntFP As New CntFP
    ''' <summary>A key slot (1..24) acts only while its flag is True.</summary>
    Public Fkey(24) As Boolean
    ''' <summary>Skips the screen's own check at the next lost focus (set by F3 中止).</summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>True while a shown entry is wrong.</summary>
    Public mblnERR_On As Boolean
    Public glngIni担当者 As Long
    Public gobjCommDB As clsCommDB
    Public mcnnMate As OracleConnection
    Public mstr画面定義_File As String
    Public gblnSNAME_Home_get As Boolean
    Public gudt項目Data() As udt項目Data
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudtCommandData() As udtCommandData
    Public lbl年月 As New Label

    Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To, txt大分類From, txt大分類To As New NnsTextBox.NnsTextBox
    Public txt分類From, txt分類To, txt部門From, txt部門To, txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txt商品From, txt商品To, txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo, txt品番From, txt品番to As New NnsTextBox.NnsTextBox
    Public txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo, txt季節From, txt季節To, txt年月日From, txt年月日To As New NnsTextBox.NnsTextBox
    Public txt年月日２From, txt年月日２To, txt年月日３From, txt年月日３To, txt年月日４From, txt年月日４To As New NnsTextBox.NnsTextBox

    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    ''' <summary>From and To box of each item index 1..23.</summary>
    Private mtxtFrom(), mtxtTo() As NnsTextBox.NnsTextBox
    ''' <summary>Selection form of the items that have one (店舗, 部門, 仕入先, メーカー, 季節).</summary>
    Private mfrm選択(23) As Frm選択
    ''' <summary>Text of each From (0) and To (1) box once shown; F3 puts it back.</summary>
    Private mstrStart(23, 1) As String
    ''' <summary>Check and radio boxes; Tag holds group, box number and start check (1).</summary>
    Private mbtnBox As New List(Of ButtonBase)

    Public Sub New()
        mtxtFrom = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From, txtメーカーFrom,
            txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom,
            txtサイズFrom, txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From}
        mtxtTo = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To, txtメーカーTo,
            txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo, txt品番to, txtカラーTo,
            txtサイズTo, txt季節To, txt年月日To, txt年月日２To, txt年月日３To, txt年月日４To}
        mfrm選択(ConKey01) = gFrm店舗選択
        mfrm選択(ConKey06) = gFrm部門選択
        mfrm選択(ConKey07) = gFrm仕入選択
        mfrm選択(ConKey08) = gFrmメーカー選択
        mfrm選択(ConKey19) = gFrm季節選択
        ClientSize = New Size(1016, 760)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Controls.Add(CntHP)
        Controls.Add(CntFP)
    End Sub

    ''' <summary>Builds the items and the check and radio groups from the definition arrays.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        glngIni担当者 = modSK0305.glngIni担当者
        For intI As Integer = 1 To 23
            subItem_Make(intI)
        Next
        For intI As Integer = 1 To 2
            subBox_Make(False, intI)
        Next
        For intI As Integer = 1 To 3
            subBox_Make(True, intI)
        Next
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>Raises ShownGo, then keeps every box's text as its start value.</summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_ShownGo()
        For intI As Integer = 1 To 23
            mstrStart(intI, 0) = mtxtFrom(intI).Text
            mstrStart(intI, 1) = mtxtTo(intI).Text
        Next
        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Places one item: its boxes hold the start values always, and show with the caption (at
    ''' PosX, PosY), "～" and To box (ToTxtFlag 1) and note (NoteFlag 1) only for Flag 1. Flag 10
    ''' or 11 shows a button that opens the item's selection form instead.
    ''' </summary>
    Private Sub subItem_Make(ByVal intI As Integer)
        Dim udt As udt項目Data = gudt項目Data(intI)
        Dim blnShow As Boolean = udt.mintFlag = 1
        Dim intX As Integer = udt.mintPosX
        If intI = ConKey16 Then
            mtxtFrom(intI).Text = udt.mstrInitFrom
            mtxtTo(intI).Text = udt.mstrInitTo
        Else
            mtxtFrom(intI).Text = fncText(intI, udt.mlngInitFrom)
            mtxtTo(intI).Text = fncText(intI, udt.mlngInitTo)
        End If
        Dim lbl As Label = If(intI = ConKey02, lbl年月, New Label)
        lbl.Text = Replace(udt.mstrName, "*", "").Trim
        lbl.Bounds = New Rectangle(intX - 210, udt.mintPosY + 2, 200, 20)
        lbl.TextAlign = ContentAlignment.MiddleRight
        lbl.Visible = blnShow OrElse fnc選択(intI)
        Controls.Add(lbl)
        For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
            txt.Tag = intI
            txt.MaxByte = udt.mintNnsMaxByte
            txt.Width = Math.Max(udt.mintNnsMaxByte, If(udt.mintNoteFlag = 2, 10, 3)) * 8 + 12
            txt.TabStop = udt.mintTabStop = 1
            txt.Visible = blnShow
            AddHandler txt.Enter, AddressOf txt_Enter
            AddHandler txt.Leave, AddressOf txt_Leave
            AddHandler txt.TextChanged, AddressOf txt_TextChanged
            AddHandler txt.KeyDown, AddressOf txt_KeyDown
            Controls.Add(txt)
        Next
        mtxtFrom(intI).Location = New Point(intX, udt.mintPosY)
        mtxtFrom(intI).TabIndex = udt.mintIndex * 2
        intX = mtxtFrom(intI).Right + 4
        If udt.mintToTxtFlag = 1 Then
            intX = fncLabel("～", intX, udt.mintPosY, blnShow).Right + 4
            mtxtTo(intI).Location = New Point(intX, udt.mintPosY)
            mtxtTo(intI).TabIndex = udt.mintIndex * 2 + 1
            intX = mtxtTo(intI).Right + 8
        Else
            mtxtTo(intI).Visible = False
        End If
        If udt.mintNoteFlag = 1 Then fncLabel(udt.mstrNoteContents.Trim, intX, udt.mintPosY, blnShow)
        If fnc選択(intI) Then
            Dim btn As New Button With {.Text = "選択...", .Tag = intI, .Bounds = New Rectangle(udt.mintPosX, udt.mintPosY - 2, 90, 26), .TabIndex = udt.mintIndex * 2}
            AddHandler btn.Click, AddressOf btn選択_Click
            Controls.Add(btn)
            mfrm選択(intI).subList_Read(mcnnMate)
        End If
    End Sub

    ''' <summary>True for an item of Flag 10 or 11 that has a selection form.</summary>
    Private Function fnc選択(ByVal intI As Integer) As Boolean
        Return mfrm選択(intI) IsNot Nothing AndAlso (gudt項目Data(intI).mintFlag = 10 OrElse gudt項目Data(intI).mintFlag = 11)
    End Function

    Private Function fncLabel(ByVal strText As String, ByVal intX As Integer, ByVal intY As Integer, ByVal blnShow As Boolean) As Label
        Dim lbl As New Label With {.Text = strText, .AutoSize = True, .Location = New Point(intX, intY + 4), .Visible = blnShow}
        Controls.Add(lbl)
        Return lbl
    End Function

    ''' <summary>A value as its box shows it: dates (NoteFlag 2) as yyyy/MM/dd, 年月 as yyyy/MM.</summary>
    Private Function fncText(ByVal intI As Integer, ByVal lngValue As Long) As String
        If gudt項目Data(intI).mintNoteFlag <> 2 Then Return CStr(lngValue)
        Return Format(lngValue, If(intI = ConKey02, "0000/00", "0000/00/00"))
    End Function

    ''' <summary>True when the text (dates without "/") is a number the host can read: a date has 8 digits (年月 6).</summary>
    Private Function fncNum(ByVal intI As Integer, ByVal strText As String) As Boolean
        Dim intLen As Integer = If(gudt項目Data(intI).mintNoteFlag <> 2, Len(strText), If(intI = ConKey02, 6, 8))
        Return strText <> "" AndAlso Len(strText) = intLen AndAlso intLen < 19 AndAlso Not strText Like "*[!0-9]*"
    End Function

    ''' <summary>Why a shown item is wrong ("" when right): not a number, or From above To.</summary>
    Private Function fncChk(ByVal intI As Integer) As String
        Dim strF As String = Replace(mtxtFrom(intI).Text, "/", "")
        Dim strT As String = Replace(mtxtTo(intI).Text, "/", "")
        Dim blnTo As Boolean = gudt項目Data(intI).mintToTxtFlag = 1
        Dim strNm As String = Replace(Replace(gudt項目Data(intI).mstrName, "*", ""), ":", "").Trim
        If intI = ConKey16 Then
            If blnTo AndAlso String.CompareOrdinal(mtxtFrom(intI).Text.Trim, mtxtTo(intI).Text.Trim) > 0 Then Return strNm & "の開始が終了より後になっています。"
            Return ""
        End If
        If Not fncNum(intI, strF) OrElse blnTo AndAlso Not fncNum(intI, strT) Then
            Return strNm & If(gudt項目Data(intI).mintNoteFlag = 2, "は日付（数字）で入力してください。", "は数字で入力してください。")
        End If
        If blnTo AndAlso CLng(strF) > CLng(strT) Then Return strNm & "の開始が終了より大きくなっています。"
        Return ""
    End Function

    ''' <summary>
    ''' Checks every shown item: the first wrong one sets mblnERR_On and says why in the message
    ''' line; once all are right an error message is cleared.
    ''' </summary>
    Private Sub subChk_All()
        Dim strMsg As String = ""
        For intI As Integer = 1 To 23
            If gudt項目Data(intI).mintFlag = 1 AndAlso strMsg = "" Then strMsg = fncChk(intI)
        Next
        If strMsg <> "" OrElse mblnERR_On Then subMsg(strMsg)
        mblnERR_On = strMsg <> ""
    End Sub

    Private Sub subMsg(ByVal strMsg As String)
        CntFP.mcntFPstrMsg = strMsg
        CntFP.cntsubFP_Disp(5)
    End Sub

    ''' <summary>Raises Got and shows the item's guidance unless an error is being shown.</summary>
    Private Sub txt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim intI As Integer = CInt(CType(sender, Control).Tag)
        RaiseEvent Frmプリント範囲_Got(intI)
        If Not mblnERR_On Then subMsg(gudt項目Data(intI).mstrMemo1.Trim)
    End Sub

    ''' <summary>
    ''' Unless mblnChk_Cancel: copies From into an empty To (CopyFlag 1), writes 8 typed digits of
    ''' a date as yyyy/MM/dd and checks the entries. Then raises Lost.
    ''' </summary>
    Private Sub txt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim txt As NnsTextBox.NnsTextBox = CType(sender, NnsTextBox.NnsTextBox)
        Dim intI As Integer = CInt(txt.Tag)
        If Not mblnChk_Cancel Then
            If txt Is mtxtFrom(intI) AndAlso gudt項目Data(intI).mintCopyFlag = 1 AndAlso mtxtTo(intI).Text = "" Then mtxtTo(intI).Text = txt.Text
            If gudt項目Data(intI).mintNoteFlag = 2 AndAlso fncNum(intI, Replace(txt.Text, "/", "")) Then txt.Text = fncText(intI, CLng(Replace(txt.Text, "/", "")))
            subChk_All()
        End If
        RaiseEvent Frmプリント範囲_Lost(intI)
    End Sub

    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Txtchg(CInt(CType(sender, Control).Tag))
    End Sub

    ''' <summary>Enter raises TxtIn and moves to the next box.</summary>
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            RaiseEvent Frmプリント範囲_TxtIn(CInt(CType(sender, Control).Tag))
            SelectNextControl(CType(sender, Control), True, True, True, True)
        End If
    End Sub

    Private Sub btn選択_Click(ByVal sender As Object, ByVal e As EventArgs)
        mfrm選択(CInt(CType(sender, Control).Tag)).ShowDialog(Me)
    End Sub

    ''' <summary>F1..F12 are slots 1..12, Shift+F1..F12 slots 13..24.</summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            subFkey_Go(CInt(e.KeyCode) - CInt(Keys.F1) + If(e.Shift, 13, 1))
        End If
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>Shows the Fkey flags on the footer buttons (enabled or not).</summary>
    Public Sub subFkey_Function()
        Array.Copy(Fkey, 1, CntFP.mcntFPintF_FUNC, 1, 24)
        CntFP.cntsubFP_Disp(1)
    End Sub

    ''' <summary>
    ''' Acts on key slot intKey (a key or a footer button) while Fkey(intKey) is True: 3 中止 puts
    ''' the entries back, 13 asks for the operator number, any other slot checks the entries and
    ''' raises Out.
    ''' </summary>
    Public Sub subFkey_Go(ByVal intKey As Integer)
        If Not Fkey(intKey) Then Exit Sub
        Select Case intKey
            Case 3
                subCancel()
            Case 13
                Dim strNo As String = fnc担当者_Input()
                If strNo <> "" AndAlso Not strNo Like "*[!0-9]*" Then
                    glngIni担当者 = CLng(strNo)
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                End If
            Case Else
                subChk_All()
                RaiseEvent Frmプリント範囲_Out(intKey)
        End Select
    End Sub

    ''' <summary>
    ''' F3 中止: every box, selection and check back to its start value, no error, and the next
    ''' lost-focus check skipped; then raises Disp_New_Go.
    ''' </summary>
    Private Sub subCancel()
        For intI As Integer = 1 To 23
            mtxtFrom(intI).Text = mstrStart(intI, 0)
            mtxtTo(intI).Text = mstrStart(intI, 1)
            If fnc選択(intI) Then mfrm選択(intI).subList_Read(mcnnMate)
        Next
        For Each btn As ButtonBase In mbtnBox
            Dim blnChk As Boolean = CType(btn.Tag, Integer())(2) = 1
            If TypeOf btn Is RadioButton Then CType(btn, RadioButton).Checked = blnChk Else CType(btn, CheckBox).Checked = blnChk
        Next
        mblnERR_On = False
        subMsg("")
        mblnChk_Cancel = True
        RaiseEvent Frmプリント範囲_Disp_New_Go()
        ' Leave runs inside the focus change, so a flag still set here means no box lost the
        ' focus (it was already in place); left set, it would skip a later, real check.
        mblnChk_Cancel = False
    End Sub

    ''' <summary>Asks for an operator number in a small dialog; Nothing when cancelled.</summary>
    Private Function fnc担当者_Input() As String
        Using frm As New Form With {.Text = "担当者", .ClientSize = New Size(250, 84), .FormBorderStyle = FormBorderStyle.FixedDialog,
                .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
            Dim txt As New NnsTextBox.NnsTextBox With {.Bounds = New Rectangle(100, 12, 70, 22), .MaxByte = 5, .Text = Format(glngIni担当者, "00000")}
            Dim btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(80, 46, 75, 28), .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button With {.Text = "キャンセル", .Bounds = New Rectangle(165, 46, 75, 28), .DialogResult = DialogResult.Cancel}
            frm.Controls.AddRange(New Control() {New Label With {.Text = "担当者番号:", .Bounds = New Rectangle(10, 15, 88, 20)}, txt, btnOK, btnCancel})
            frm.AcceptButton = btnOK
            frm.CancelButton = btnCancel
            If frm.ShowDialog(Me) = DialogResult.OK Then Return txt.Text
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Builds a check group (blnRadio False, 1..2) or radio group (True, 1..3) of Flag 1: caption,
    ''' place and size, and the boxes whose chkNmNFlag is set with caption, place and start check.
    ''' </summary>
    Private Sub subBox_Make(ByVal blnRadio As Boolean, ByVal intG As Integer)
        Dim udt As udtボックス項目Data = If(blnRadio, gudtラジオボックス項目Data, gudtチェックボックス項目Data)(intG)
        If udt.mintFlag <> 1 Then Exit Sub
        Dim gbx As New GroupBox With {.Text = udt.mstrGbxNm.Trim, .Bounds = New Rectangle(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)}
        Controls.Add(gbx)
        gbx.BringToFront()
        For intK As Integer = 1 To 8
            If Not CBool(fncBox(udt, "mblnchkNm{0}Flag", intK)) Then Continue For
            Dim blnChk As Boolean = CBool(fncBox(udt, "mblnchkNm{0}_Chk", intK))
            Dim btn As ButtonBase
            If blnRadio Then
                btn = New RadioButton
                AddHandler CType(btn, RadioButton).CheckedChanged, AddressOf rbn_CheckedChanged
            Else
                btn = New CheckBox
                AddHandler CType(btn, CheckBox).CheckedChanged, AddressOf chk_CheckedChanged
            End If
            btn.Text = CStr(fncBox(udt, "mstrchkNm{0}", intK))
            btn.Location = New Point(CInt(fncBox(udt, "mintchkNm{0}_X", intK)), CInt(fncBox(udt, "mintchkNm{0}_Y", intK)))
            btn.AutoSize = True
            btn.Tag = New Integer() {intG, intK, If(blnChk, 1, 0)}
            gbx.Controls.Add(btn)
            mbtnBox.Add(btn)
            If blnRadio Then CType(btn, RadioButton).Checked = blnChk Else CType(btn, CheckBox).Checked = blnChk
        Next
    End Sub

    ''' <summary>Field strName (with {0} for the box number intK) of a group definition.</summary>
    Private Shared Function fncBox(ByVal udt As udtボックス項目Data, ByVal strName As String, ByVal intK As Integer) As Object
        Return GetType(udtボックス項目Data).GetField(String.Format(strName, intK)).GetValue(udt)
    End Function

    ''' <summary>Sets the checked state of box intK of group intG in a definition array.</summary>
    Private Shared Sub subBox_Chk(ByVal udt() As udtボックス項目Data, ByVal intG As Integer, ByVal intK As Integer, ByVal blnChk As Boolean)
        Dim obj As ValueType = udt(intG)
        GetType(udtボックス項目Data).GetField("mblnchkNm" & intK & "_Chk").SetValue(obj, blnChk)
        udt(intG) = CType(obj, udtボックス項目Data)
    End Sub

    ''' <summary>A check box change follows into its _Chk flag and raises Chk1Chg or Chk2chg.</summary>
    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As CheckBox = CType(sender, CheckBox)
        Dim intTag() As Integer = CType(chk.Tag, Integer())
        subBox_Chk(gudtチェックボックス項目Data, intTag(0), intTag(1), chk.Checked)
        If intTag(0) = 1 Then RaiseEvent Frmプリント範囲_Chk1Chg(intTag(1)) Else RaiseEvent Frmプリント範囲_Chk2chg(intTag(1))
    End Sub

    ''' <summary>
    ''' A radio change follows into its _Chk flag; the chosen box goes to gintRbn1_Type..3 and
    ''' raises Rbn1Chg..3.
    ''' </summary>
    Private Sub rbn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim rbn As RadioButton = CType(sender, RadioButton)
        Dim intTag() As Integer = CType(rbn.Tag, Integer())
        subBox_Chk(gudtラジオボックス項目Data, intTag(0), intTag(1), rbn.Checked)
        If Not rbn.Checked Then Exit Sub
        Select Case intTag(0)
            Case 1
                gintRbn1_Type = intTag(1)
                RaiseEvent Frmプリント範囲_Rbn1Chg(intTag(1))
            Case 2
                gintRbn2_Type = intTag(1)
                RaiseEvent Frmプリント範囲_Rbn2Chg(intTag(1))
            Case 3
                gintRbn3_Type = intTag(1)
                RaiseEvent Frmプリント範囲_Rbn3Chg(intTag(1))
        End Select
    End Sub
End Class
