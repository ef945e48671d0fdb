Option Strict On
Option Explicit On

' The range entry screen as the program shows it: items from the definition, entry checks, keys,
' operator, settings dialog, selection forms, check and radio groups.
<TestFixture>
Public Class RangeScreenTests
    ''' <summary>
    ''' Init deletes this file, so each test starts from the definition the program writes by
    ''' default; EditDefinition edits it after one empty run.
    ''' </summary>
    Private ReadOnly DefFile As String = Path.Combine(Application.StartupPath, "INI", "SK0305_仕入モニターエラー.xml")

    <SetUp> Public Sub Init()
        WriteIni()
        ClearData()
        File.Delete(DefFile)
        ' gintRbn1_Type is a global that CheckAndRadioGroupsFollowTheDefinition sets to 5; it is
        ' put back to 0 so that no test starts from another test's choice.
        gintRbn1_Type = 0
    End Sub

    ''' <summary>Writes the default definition (one run), then sets part n of entries: element, n, value, ...</summary>
    Private Sub EditDefinition(ByVal ParamArray changes() As Object)
        ' An empty run makes the program write the default definition, which is then edited in
        ' place.
        RunProgram(Sub()
                   End Sub)
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        ' Whitespace is preserved so the rewritten file keeps the layout of the program's own
        ' apart from the changed fields.
        Dim doc As New Xml.XmlDocument With {.PreserveWhitespace = True}
        Using r As New StreamReader(DefFile, enc)
            doc.Load(r)
        End Using
        ' changes is read in triples: element name, zero-based field index, new text. ("Xml店舗", 2,
        ' "0010") sets the third comma field of <Xml店舗> to 0010; a missing element or an index
        ' past the last field throws.
        For i As Integer = 0 To changes.Length - 1 Step 3
            Dim el As Xml.XmlElement = doc.DocumentElement(CStr(changes(i)))
            Dim parts() As String = el.InnerText.Split(","c)
            parts(CInt(changes(i + 1))) = CStr(changes(i + 2))
            el.InnerText = String.Join(",", parts)
        Next
        ' False overwrites the file, and the same Shift_JIS encoding is used as for reading, so
        ' the program loads it on the next run as before.
        Using w As New StreamWriter(DefFile, False, enc)
            doc.Save(w)
        End Using
    End Sub

    ''' <summary>Texts of the visible labels of the range screen.</summary>
    Private Shared Function Shown() As List(Of String)
        ' Only labels placed straight on the form count; labels inside group boxes or panels are
        ' not in these Controls. Hidden labels are left out, so the list holds what the screen
        ' shows.
        Return gFrmプリント範囲.Controls.OfType(Of Label).Where(Function(c) c.Visible).Select(Function(c) c.Text).ToList
    End Function

    ''' <summary>Runs the protected handler strName (OnKeyDown, OnClick) of ctl as the keyboard or mouse does.</summary>
    Private Shared Sub Raise(ByVal ctl As Control, ByVal strName As String, ByVal e As EventArgs)
        ' The handler is looked up on Control and invoked on ctl, so any override in the form or
        ' control runs, as for a real key press or click; e must be the type the handler takes,
        ' e.g. KeyEventArgs for OnKeyDown.
        GetType(Control).GetMethod(strName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {e})
    End Sub

    Private Shared Sub ClickOK(ByVal frm As Form)
        ' Throws if the dialog has no button with the text OK placed straight on it.
        frm.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
    End Sub

    <Test> Public Sub DefaultDefinitionShowsItsItemsWithStartValues()
        RunProgram(
            Sub()
                With gFrmプリント範囲
                    ' The date boxes start at today's date, so the expected text is built at run
                    ' time in the same yyyy/MM/dd form.
                    Dim today As String = Format(Now, "yyyy/MM/dd")
                    Dim boxes() As Control = {.txt店舗From, .txt店舗To, .txt日付From, .txt日付To, .txt仕入先From, .txt仕入先To, .txt担当者From, .txt担当者To,
                        .txt委託From, .txt委託To, .txtレポートFrom, .txtレポートTo, .txt年月日From, .txt年月日To}
                    ' One expected start value per box in boxes, in the same order: e.g. 店舗
                    ' 0-99999, 担当者 up to thirteen nines, the slip number box up to 9999999.
                    Dim texts() As String = {"0", "99999", today, today, "0", "999999", "0", "9999999999999", "1", "12", "0", "9999999", "0000/00/00", "9999/99/99"}
                    For i As Integer = 0 To boxes.Length - 1
                        Assert.IsTrue(boxes(i).Visible, texts(i))
                        Assert.AreEqual(texts(i), boxes(i).Text)
                    Next
                    CollectionAssert.IsSubsetOf({"店舗コード:", "処理日:", "仕入先:", "担当者:", "取引区分 :", "1:仕入 2:返品 3:値引 11:現金仕入 12:現金返品", "伝票番号 :", "伝票日付:"}, Shown)
                    CollectionAssert.DoesNotContain(Shown, "大分類:")
                    ' Boxes of items the default definition does not use are hidden, yet (below)
                    ' still hold their start values.
                    For Each hidden As Control In New Control() {.txt年月From, .txt大分類From, .txt分類To, .txt商品From, .txt品番From, .txt季節From, .txt年月日３From, .lbl年月}
                        Assert.IsFalse(hidden.Visible)
                    Next
                    Assert.AreEqual("9999", .txt分類To.Text)
                    Assert.AreEqual("0000/00/00", .txt年月日３From.Text)
                    ' The default definition has no check or radio groups.
                    Assert.AreEqual(0, .Controls.OfType(Of GroupBox).Count)
                    Assert.AreEqual("仕入モニターエラー", .CntHP.Controls(0).Text)
                    ' Header control 8 shows the operator as five digits;
                    ' ShiftF1ChangesTheOperatorAndItIsSaved shows 42 becoming 00042.
                    Assert.AreEqual("00001", .CntHP.Controls(8).Text)
                End With
            End Sub)
    End Sub

    <Test> Public Sub WrongEntryIsRefusedAndBlocksOutput()
        Dim opened As Integer
        RunProgram(
            Sub()
                ' Any form the program opens is counted and closed at once; the test expects none,
                ' since no output may start while an entry is wrong.
                gOnForm =
                    Sub(f)
                        opened += 1
                        f.Close()
                    End Sub
                With gFrmプリント範囲
                    Dim msg17 As String = CStr(Sql("SELECT MSG FROM MESSAGE WHERE NO = 17").Rows(0)(0))
                    ' "1a" is checked when the focus leaves the store box, and mblnERR_On is then
                    ' set.
                    .txt店舗From.Text = "1a"
                    .txt店舗To.Focus()
                    Assert.IsTrue(.mblnERR_On)
                    ' Moving on to another box does not clear the error: the message stays until
                    ' the entry is put right.
                    .txt仕入先From.Focus()
                    Assert.AreEqual("店舗コードは数字で入力してください。", .CntFP.mcntFPstrMsg, "the error stays until put right")
                    ' F5 to F8 each refuse with message 17 while the error stands.
                    For key As Integer = 5 To 8
                        .subFkey_Go(key)
                        Assert.AreEqual(msg17, .CntFP.mcntFPstrMsg)
                    Next
                    ' A start of 500 above an end of 100 is refused with its own message; raising
                    ' the end to 900 clears the error, and the footer then shows the guidance of
                    ' the supplier box, which holds the focus.
                    .txt店舗From.Text = "500"
                    .txt店舗To.Text = "100"
                    .txt店舗To.Focus()
                    .txt仕入先From.Focus()
                    Assert.AreEqual("店舗コードの開始が終了より大きくなっています。", .CntFP.mcntFPstrMsg)
                    .txt店舗To.Text = "900"
                    .txt店舗To.Focus()
                    .txt仕入先From.Focus()
                    Assert.IsFalse(.mblnERR_On)
                    Assert.AreEqual(.gudt項目Data(ConKey07).mstrMemo1.Trim, .CntFP.mcntFPstrMsg)
                    ' typed but not yet left: the key checks it first
                    .txt年月日From.Focus()
                    ' Full-width digits typed but not yet left: F5 checks the box with the focus
                    ' before anything else and refuses with message 17.
                    .txt年月日From.Text = "２０２６１２０１"
                    .subFkey_Go(5)
                    Assert.IsTrue(.mblnERR_On)
                    Assert.AreEqual(msg17, .CntFP.mcntFPstrMsg)
                End With
            End Sub)
        Assert.AreEqual(0, opened)
    End Sub

    <Test> Public Sub EntryEventsGuidanceCopyAndDateDigits()
        Dim got As New List(Of Integer), txtIn As New List(Of Integer), chg As New List(Of Integer)
        RunProgram(
            Sub()
                With gFrmプリント範囲
                    ' Each handler records the item key the form passes with its event.
                    AddHandler .Frmプリント範囲_Got, Sub(e) got.Add(e)
                    AddHandler .Frmプリント範囲_TxtIn, Sub(e) txtIn.Add(e)
                    AddHandler .Frmプリント範囲_Txtchg, Sub(e) chg.Add(e)
                    .txt仕入先From.Focus()
                    Assert.AreEqual(.gudt項目Data(ConKey07).mstrMemo1.Trim, .CntFP.mcntFPstrMsg)
                    ' With the To box emptied first, Enter in the supplier From box copies 100
                    ' into it and moves the focus there.
                    .txt仕入先To.Text = ""
                    .txt仕入先From.Text = "100"
                    Raise(.txt仕入先From, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                    Assert.AreSame(.txt仕入先To, .ActiveControl)
                    Assert.AreEqual("100", .txt仕入先To.Text)
                    .txt年月日From.Focus()
                    ' Eight plain digits are turned into 2026/12/01 when the box is left, and are
                    ' accepted.
                    .txt年月日From.Text = "20261201"
                    .txt年月日To.Focus()
                    Assert.AreEqual("2026/12/01", .txt年月日From.Text)
                    Assert.IsFalse(.mblnERR_On)
                End With
            End Sub)
        ' TxtIn came once and only for the supplier box (ConKey07), while Got and Txtchg came for
        ' ConKey07 and ConKey20 among any others.
        CollectionAssert.AreEqual({ConKey07}, txtIn)
        CollectionAssert.IsSubsetOf({ConKey07, ConKey20}, got)
        CollectionAssert.IsSubsetOf({ConKey07, ConKey20}, chg)
    End Sub

    <Test> Public Sub F3PutsEverythingBackFromTheFooterButton()
        Dim newGo As Integer
        RunProgram(
            Sub()
                With gFrmプリント範囲
                    ' Disp_New_Go is counted on every F3; the two presses below must give 2.
                    AddHandler .Frmプリント範囲_Disp_New_Go, Sub() newGo += 1
                    ' The footer's F3 button is found by its Tag and clicked through OnClick, as
                    ' the mouse would.
                    Dim btnF3 As Button = .CntFP.Controls.OfType(Of Button).First(Function(b) CInt(b.Tag) = 3)
                    .txt仕入先From.Focus()
                    .txt仕入先From.Text = "abc"
                    ' Two changes for F3 to undo: a wrong supplier, which sets the error, and an
                    ' end date other than today.
                    .txt日付To.Text = "2026/01/01"
                    .txt仕入先To.Focus()
                    Assert.IsTrue(.mblnERR_On)
                    ' F3 puts every box back to its start value, clears the error, moves the focus
                    ' to the store From box and shows that item's guidance (ConKey01).
                    Raise(btnF3, "OnClick", EventArgs.Empty)
                    Assert.AreEqual("0", .txt仕入先From.Text)
                    Assert.AreEqual(Format(Now, "yyyy/MM/dd"), .txt日付To.Text)
                    Assert.IsFalse(.mblnERR_On)
                    Assert.AreSame(.txt店舗From, .ActiveControl)
                    Assert.AreEqual(.gudt項目Data(ConKey01).mstrMemo1.Trim, .CntFP.mcntFPstrMsg)
                    ' again with the focus already in the store box: no box loses it, no check is to skip
                    Raise(btnF3, "OnClick", EventArgs.Empty)
                    .txt店舗From.Text = "x"
                    .txt店舗To.Focus()
                    Assert.IsTrue(.mblnERR_On)
                End With
            End Sub)
        Assert.AreEqual(2, newGo)
    End Sub

    <Test> Public Sub KeysActOnlyWhileEnabled()
        Dim outs As New List(Of Integer)
        Dim settings As Integer
        RunProgram(
            Sub()
                gOnForm =
                    Sub(f)
                        ' Only the settings dialog is counted; every form opened is closed at
                        ' once.
                        If TypeOf f Is FrmSK0305_設定 Then settings += 1
                        f.Close()
                    End Sub
                With gFrmプリント範囲
                    AddHandler .Frmプリント範囲_Out, Sub(e) outs.Add(e)
                    ' Buttons are sorted by their numeric Tag, so the list follows the key
                    ' numbers: btn(4) is the F5 button.
                    Dim btn As List(Of Button) = .CntFP.Controls.OfType(Of Button).OrderBy(Function(b) CInt(b.Tag)).ToList
                    Assert.AreEqual("F5" & vbCrLf & "表示", btn(4).Text)
                    Assert.IsTrue(btn(2).Enabled, "F3 follows Fkey, not the footer flag")
                    ' btn(8), the F9 button in this order, starts disabled, so the F9 press below
                    ' raises no Out event.
                    Assert.IsFalse(btn(8).Enabled)
                    Raise(gFrmプリント範囲, "OnKeyDown", New KeyEventArgs(Keys.F9))
                    ' Shift+F5 raises Out with 17 and opens the settings dialog, counted once.
                    Raise(gFrmプリント範囲, "OnKeyDown", New KeyEventArgs(Keys.F5 Or Keys.Shift))
                    .Fkey(17) = False
                    ' subFkey_Function brings the buttons in line with Fkey, after which btn(16)
                    ' is disabled and the second Shift+F5 does nothing, so settings stays 1.
                    .subFkey_Function()
                    Assert.IsFalse(btn(16).Enabled)
                    Raise(gFrmプリント範囲, "OnKeyDown", New KeyEventArgs(Keys.F5 Or Keys.Shift))
                    .txt仕入先From.Text = "x"
                    ' With Fkey(3) off, F3 no longer resets the boxes, so the wrong text "x"
                    ' stays.
                    .Fkey(3) = False
                    Raise(gFrmプリント範囲, "OnKeyDown", New KeyEventArgs(Keys.F3))
                    Assert.AreEqual("x", .txt仕入先From.Text)
                End With
            End Sub)
        CollectionAssert.AreEqual({17, 1}, outs)
        Assert.AreEqual(1, settings)
    End Sub

    <Test> Public Sub ShiftF1ChangesTheOperatorAndItIsSaved()
        RunProgram(
            Sub()
                gOnForm =
                    Sub(f)
                        ' The operator dialog's first text box gets 42, confirmed with OK.
                        f.Controls.OfType(Of TextBox).First.Text = "42"
                        ClickOK(f)
                    End Sub
                ' Key 13 is Shift+F1 here.
                gFrmプリント範囲.subFkey_Go(13)
                Assert.AreEqual("00042", gFrmプリント範囲.CntHP.Controls(8).Text)
            End Sub)
        Dim doc As New Xml.XmlDocument
        ' The settings file read after the run holds the new operator, zero-padded, in Xml担当者.
        doc.Load(IniFile)
        Assert.AreEqual("00042", doc.DocumentElement("Xml担当者").InnerText)
    End Sub

    <Test> Public Sub ShiftF5ChangesTheDefinitionForTheNextStart()
        RunProgram(
            Sub()
                gOnForm =
                    Sub(f)
                        ' The settings dialog lists definition elements by name in the first
                        ' column and their comma fields in the second; field 1 of Xml店舗 is the
                        ' label text.
                        Dim row As DataGridViewRow = f.Controls.OfType(Of DataGridView).First.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Xml店舗")
                        Dim parts() As String = CStr(row.Cells(1).Value).Split(","c)
                        parts(1) = "納品店舗:"
                        row.Cells(1).Value = String.Join(",", parts)
                        ClickOK(f)
                    End Sub
                gFrmプリント範囲.subFkey_Go(17)
                ' The screen in use keeps its label; the change shows only when the program starts
                ' again.
                CollectionAssert.Contains(Shown, "店舗コード:")
            End Sub)
        RunProgram(Sub() CollectionAssert.Contains(Shown, "納品店舗:"))
    End Sub

    <Test> Public Sub SelectionFormChoiceReachesTheFetch()
        ' The company 2 store is not offered: the list at start holds three items.
        Sql("INSERT INTO TENPO VALUES (1, 1, '本店'), (1, 2, '支店'), (1, 3, '倉庫'), (2, 4, '他社')")
        ' Field 2 of Xml店舗 set to 0010 hides the store boxes and shows a 選択... button instead.
        EditDefinition("Xml店舗", 2, "0010")
        Dim counts As New List(Of Integer)
        RunProgram(
            Sub()
                gOnForm =
                    Sub(f)
                        If TypeOf f Is Frm店舗選択 Then
                            Dim lst As CheckedListBox = f.Controls.OfType(Of CheckedListBox).First
                            counts.Add(lst.CheckedItems.Count)
                            For i As Integer = 0 To 2
                                ' First opening: all three items start checked, only item 1 (store
                                ' 2) is left checked and OK keeps it. Later openings check all
                                ' three but close without OK, so the kept choice stays store 2
                                ' alone, shown by the count of 1 each time.
                                lst.SetItemChecked(i, i = 1 OrElse counts.Count > 1)
                            Next
                            If counts.Count = 1 Then ClickOK(f) Else f.Close()
                        Else
                            f.Close()
                        End If
                    End Sub
                With gFrmプリント範囲
                    Assert.IsFalse(.txt店舗From.Visible)
                    Dim btn As Button = .Controls.OfType(Of Button).First(Function(b) b.Text = "選択...")
                    For i As Integer = 1 To 3
                        btn.PerformClick()
                    Next
                    ' F5 passes the choice on to the fetch form: the free-store flag, a count of 1
                    ' and the list {2}.
                    .subFkey_Go(5)
                    Assert.IsTrue(gFrmモニター明細.mblnTenpoFree)
                    Assert.AreEqual(1, gFrmモニター明細.mintTENPO_Free_MAX)
                    CollectionAssert.AreEqual({2}, gFrmモニター明細.mudtTENPO_SET)
                End With
            End Sub)
        CollectionAssert.AreEqual({3, 1, 1}, counts, "all at start, then the choice kept with OK")
    End Sub

    <Test> Public Sub CheckAndRadioGroupsFollowTheDefinition()
        ' Field 1 of Xmlチェック1 and Xmlラジオ1 set to 1 shows both groups.
        EditDefinition("Xmlチェック1", 1, "1", "Xmlラジオ1", 1, "1")
        Dim chk1 As New List(Of Integer), rbn1 As New List(Of Integer)
        RunProgram(
            Sub()
                With gFrmプリント範囲
                    AddHandler .Frmプリント範囲_Chk1Chg, Sub(e) chk1.Add(e)
                    AddHandler .Frmプリント範囲_Rbn1Chg, Sub(e) rbn1.Add(e)
                    Dim gbx As GroupBox = .Controls.OfType(Of GroupBox).First(Function(g) g.Text = "区分選択")
                    Assert.AreEqual(New Drawing.Rectangle(220, 500, 590, 62), gbx.Bounds)
                    Dim chks As List(Of CheckBox) = gbx.Controls.OfType(Of CheckBox).ToList
                    CollectionAssert.AreEqual({"取置中", "引渡済み", "取消済み"}, chks.Select(Function(c) c.Text))
                    ' The first box starts checked; checking the second sets mblnchkNm2_Chk and
                    ' raises Chk1Chg with 2.
                    Assert.IsTrue(chks(0).Checked)
                    chks(1).Checked = True
                    Assert.IsTrue(.gudtチェックボックス項目Data(1).mblnchkNm2_Chk)
                    Dim rbns As List(Of RadioButton) = .Controls.OfType(Of GroupBox).First(Function(g) g.Text = "縦軸項目").Controls.OfType(Of RadioButton).ToList
                    ' Radio 3 then radio 5 are chosen: Rbn1Chg comes with 3 and 5, gintRbn1_Type
                    ' ends at 5, and the flag for radio 3 is off again.
                    rbns(2).Checked = True
                    rbns(4).Checked = True
                    Assert.AreEqual(5, gintRbn1_Type)
                    Assert.IsFalse(.gudtラジオボックス項目Data(1).mblnchkNm3_Chk)
                    Assert.IsTrue(.gudtラジオボックス項目Data(1).mblnchkNm5_Chk)
                    ' F3 puts the groups back to the start state: box 2 cleared, which raises a
                    ' second Chk1Chg with 2, box 1 checked and radio 5 cleared.
                    .subFkey_Go(3)
                    Assert.IsFalse(chks(1).Checked)
                    Assert.IsTrue(chks(0).Checked)
                    Assert.IsFalse(rbns(4).Checked)
                End With
            End Sub)
        CollectionAssert.AreEqual({2, 2}, chk1)
        CollectionAssert.AreEqual({3, 5}, rbn1)
    End Sub
End Class
