Option Strict On
Option Explicit On

' The CSV output (F8) through the program, and the fetch rules of Frmモニター明細.
<TestFixture>
Public Class FetchTests
    ''' <summary>
    ''' The CSV path is also given as the save-dialog answer in fncF8, and Init deletes it before
    ''' each test, so a file found afterwards was written by that test's F8.
    ''' </summary>
    Private ReadOnly mstrCsv As String = Path.Combine(Application.StartupPath, "out.csv")
    Private ReadOnly mstrDef As String = Path.Combine(Application.StartupPath, "INI", "SK0305_仕入モニターエラー.xml")
    ''' <summary>
    ''' The CSV and the definition file are read and written as Shift_JIS; with another encoding the
    ''' Japanese titles and names would not match the expected strings.
    ''' </summary>
    Private ReadOnly SJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Opened on the first fncFetch of a test and shared by the later fetches of that test; Done
    ''' closes it.
    ''' </summary>
    Private mcnn As OracleConnection
    ''' <summary>The footer message right after F8.</summary>
    Private mstrFooter As String

    ''' <summary>
    ''' The old CSV is removed so that fncF8 returns Nothing unless the run under test writes a new
    ''' file.
    ''' </summary>
    <SetUp> Public Sub Init()
        ClearData()
        WriteIni()
        File.Delete(mstrCsv)
    End Sub

    <TearDown> Public Sub Done()
        If mcnn IsNot Nothing Then mcnn.Close()
    End Sub

    Private Sub AddName(ByVal strTable As String, ByVal intCd As Integer, ByVal strNm As String)
        ' The table name is joined into the SQL text, so only the fixed table names used here
        ' belong there; code and name are bound as parameters, and the company is always 1.
        Sql("INSERT INTO " & strTable & " (KAISYA, CD, NM) VALUES (1, :CD, :NM)", "CD", intCd, "NM", strNm)
    End Sub

    ''' <summary>Fills the range boxes the default screen reads: stores 1-99999, 処理日 December 2026, every supplier, operator, slip and slip date.</summary>
    Private Sub subRange()
        With gFrmプリント範囲
            .txt店舗From.Text = "1" : .txt店舗To.Text = "99999"
            .txt日付From.Text = "2026/12/01" : .txt日付To.Text = "2026/12/31"
            .txt仕入先From.Text = "0" : .txt仕入先To.Text = "999999"
            .txt担当者From.Text = "0" : .txt担当者To.Text = "9999999999999"
            .txt委託From.Text = "1" : .txt委託To.Text = "12"
            .txtレポートFrom.Text = "0" : .txtレポートTo.Text = "99999999"
            ' The slip date range 0000/00/00 to 9999/99/99 leaves every slip date in.
            .txt年月日From.Text = "0000/00/00" : .txt年月日To.Text = "9999/99/99"
        End With
    End Sub

    ''' <summary>Runs the program, fills the range (then more), presses F8 and returns the CSV lines (Nothing when none was written).</summary>
    Private Function fncF8(ByVal strAnswer As String, Optional ByVal subMore As Action = Nothing) As String()
        ' Everything in this lambda runs while the program is up, in this order: default range,
        ' the test's own changes, then F8; the footer is read straight after F8 so later activity
        ' cannot replace it.
        RunProgram(Sub()
                       subRange()
                       If subMore IsNot Nothing Then subMore()
                       gFrmプリント範囲.subFkey_Go(8)
                       mstrFooter = gFrmプリント範囲.CntFP.mcntFPstrMsg
                   End Sub, New TestCommDB With {.mstrAnswer = strAnswer})
        Return If(File.Exists(mstrCsv), File.ReadAllLines(mstrCsv, SJIS), Nothing)
    End Function

    <Test> Public Sub F8WritesErrorLinesToCsv()
        ' With 下代表示 0 the cost columns stay in the CSV but are left empty: in strRow(0), 原単価 and
        ' 原価金額 are the empty fields between 数量 2.00 and 売単価 1000.00.
        WriteIni("Xml下代表示", "0")
        AddName("TENPO", 1, "本店") : AddName("TENPO", 2, "駅前店")
        AddName("SIIRE", 100, "山田商会") : AddName("SIIRE", 300, "帳合センター")
        AddName("MAKER", 5, "ブランドA") : AddName("BUMON", 10, "衣料")
        Sql("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM) VALUES (1, 0, :CD, :NM)", "CD", 4900000000001L, "NM", "シャツ")
        Sql("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 3, 1, :N3), (1, 6, 3, :N6), (1, 8, 2, :N8)", "N3", "春夏", "N6", "M", "N8", "赤")
        ' Put in against the expected order: store, 処理日, 区分, 仕入先, 伝票, then line.
        AddLine("TENPO", 2, "DENP", 1001, "SEQ", 1)
        AddLine("S_DATE", 20261202, "DENP", 1002, "SEQ", 2, "GYO", 2)
        AddLine("S_DATE", 20261202, "DENP", 1002, "SEQ", 2)
        AddLine("KUBN", 2, "DENP", 1003, "SEQ", 3)
        AddLine("SIIRE", 200, "DENP", 1004, "SEQ", 4)
        AddLine("DENP", 1005, "SEQ", 5)
        ' Slip 1000 fills every name lookup: KISETU 1, SIZENO 3 and COLONO 2 resolve through the
        ' SNAME rows above to 春夏, M and 赤; its CYOUAI 300 stays out because switch 28 is not on.
        AddLine("DENP", 1000, "SEQ", 6, "CYOUAI", 300, "MAKER", 5, "HINBAN", "HB-1", "COLONO", 2, "SIZENO", 3, "KISETU", 1, "BUMON", 10)
        ' DELDATE 0 marks a live line, which the CSV leaves out, so slip 999 never appears.
        AddLine("DENP", 999, "SEQ", 7, "DELDATE", 0)

        Dim strLine() As String = fncF8(mstrCsv)
        Assert.AreEqual("仕入モニターエラー(SK0305)", strLine(0))
        Assert.AreEqual("店舗コード,店舗名称,処理日付,伝票日付,登録時間,区分1,区分2,伝票番号,仕入先,仕入先名称,エラー,行,担当,商品コード,商品名称,ブランド,ブランド名称,品番,ｶﾗｰ,ｻｲｽﾞ,季節,ｱｲﾃﾑ,ｱｲﾃﾑ名称,数量,原単価,原価金額,売単価,売価金額,粗利率,税,連番,", strLine(2))
        Dim strRow() As String = strLine.Skip(3).ToArray
        ' Field 7 is 伝票番号 and field 11 is 行 in the heading, so each row is reduced to slip-line,
        ' e.g. 1002-2.
        Assert.AreEqual("1000-1 1005-1 1004-1 1003-1 1002-1 1002-2 1001-1", String.Join(" ", strRow.Select(Function(s) s.Split(","c)(7) & "-" & s.Split(","c)(11))))
        ' 粗利率 30.00 follows from 売単価 1000 against the unit cost 700 that
        ' CsvHas帳合先ColumnsOnlyWithSwitch28 shows for the same default line: (1000 - 700) / 1000 =
        ' 30%.
        Assert.AreEqual("1,本店,20261201,20261130,93015,仕入,,1000,100,山田商会,エラー,1,1,4900000000001,シャツ,5,ブランドA,HB-1,赤,M,春夏,10,衣料,2.00,,,1000.00,2000,30.00,外,6,", strRow(0))
        ' The seventh row is store 2's slip 1001, whose name comes from the TENPO row added above.
        StringAssert.StartsWith("2,駅前店,20261201,", strRow(6))
        For Each s As String In strRow
            ' Every row must split into as many fields as the heading, the empty field after the
            ' trailing comma included, so a missing or extra comma in any row fails here.
            Assert.AreEqual(strLine(2).Split(","c).Length, s.Split(","c).Length, s)
        Next
    End Sub

    <Test> Public Sub CsvHas帳合先ColumnsOnlyWithSwitch28()
        ' The SNAME row MAIN 999, SUB 28 is the switch: VALUE1 = 1 adds 帳合先 and 帳合先名称 after 連番, in
        ' the heading and in each row.
        Sql("UPDATE SNAME SET VALUE1 = 1 WHERE MAIN = 999 AND SUB = 28")
        AddName("SIIRE", 300, "帳合センター")
        AddLine("CYOUAI", 300)
        Dim strLine() As String = fncF8(mstrCsv)
        StringAssert.EndsWith(",売価金額,粗利率,税,連番,帳合先,帳合先名称,", strLine(2))
        ' With 下代表示 as WriteIni leaves it, the cost fields 700.00 and 1400 are filled, unlike in
        ' F8WritesErrorLinesToCsv.
        StringAssert.EndsWith(",2.00,700.00,1400,1000.00,2000,30.00,外,1,300,帳合センター,", strLine(3))
        Assert.AreEqual(strLine(2).Split(","c).Length, strLine(3).Split(","c).Length)
    End Sub

    <Test> Public Sub F8WritesNothingWithoutLinesOrFile()
        AddLine("TENPO", 2)
        ' The only line is in store 2 and the store range ends at 1, so F8 finds nothing: one
        ' message box and no file.
        Assert.IsNull(fncF8(mstrCsv, Sub() gFrmプリント範囲.txt店舗To.Text = "1"))
        Assert.AreEqual({"該当するデータがありません。"}, gMsgBoxes.ToArray)

        ' Now the line is in range but the file dialog is answered with Nothing: F8 stops with the
        ' cancel footer and shows no message box.
        Assert.IsNull(fncF8(Nothing))
        Assert.AreEqual("ＣＳＶ書出しを中止しました。", mstrFooter)
        Assert.IsEmpty(gMsgBoxes)
    End Sub

    <Test> Public Sub SlipNumberRangeFromZeroKeepsItsUpperBound()
        ' The slip range 0 to 50000 must keep slip 1 and drop 60000: the four lines are the title,
        ' the second line, the heading and one row.
        AddLine("DENP", 1, "SEQ", 1)
        AddLine("DENP", 60000, "SEQ", 2)
        Dim strLine() As String = fncF8(mstrCsv, Sub() gFrmプリント範囲.txtレポートTo.Text = "50000")
        Assert.AreEqual(4, strLine.Length)
        Assert.AreEqual("1", strLine(3).Split(","c)(7))
    End Sub

    <Test> Public Sub SlipDateRangeReadsItsOwnToBox()
        ' 処理日 without a To box (one day), 伝票日付 with one.
        If Not File.Exists(mstrDef) Then RunProgram(Sub() Return)
        ' The original text is kept so the Finally block puts the definition back even when an
        ' assertion fails.
        Dim strDef As String = File.ReadAllText(mstrDef, SJIS)
        Try
            ' The pattern keeps the first twelve comma fields of <Xml日付> and any zeros after them,
            ' and turns the next 1 into 0; per the test's own note this leaves 処理日 with no To box.
            File.WriteAllText(mstrDef, Text.RegularExpressions.Regex.Replace(strDef, "(<Xml日付>(?:[^,]*,){12}0*)1", "${1}0"), SJIS)
            AddLine("DENP", 1, "SEQ", 1)
            ' Slip 1 keeps the default 伝票日付 (20261130 in the CSV test), slip 2 is dated 20261215;
            ' only slip 2 lies in 2026/12/01-2026/12/31, and its 処理日 20261201 matches the one-day
            ' range.
            AddLine("DENP", 2, "SEQ", 2, "DDATE", 20261215)
            Dim strLine() As String = fncF8(mstrCsv, Sub()
                                                        gFrmプリント範囲.txt年月日From.Text = "2026/12/01"
                                                        gFrmプリント範囲.txt年月日To.Text = "2026/12/31"
                                                    End Sub)
            Assert.AreEqual(4, strLine.Length)
            ' Store 1 has no TENPO row in this test, so its name field is empty.
            StringAssert.StartsWith("1,,20261201,20261215,", strLine(3))
        Finally
            File.WriteAllText(mstrDef, strDef, SJIS)
        End Try
    End Sub

    ''' <summary>Runs Frmモニター明細 as Fncデータ取得実行 does (every column, error lines too) with more settings.</summary>
    Private Function fncFetch(ByVal subSet As Action(Of Frmモニター明細), Optional ByVal frm As Frmモニター明細 = Nothing) As Frmモニター明細
        ' Only the first call opens the connection; later calls in the test, a reused form
        ' included, share mcnn.
        If mcnn Is Nothing Then
            mcnn = New OracleConnection(CONNECT)
            mcnn.Open()
        End If
        gintIni会社 = 1
        ' A form passed in is reused and fetches again; otherwise a new one is made on the shared
        ' connection.
        frm = If(frm, New Frmモニター明細 With {.gcnnMate = mcnn})
        With frm
            .subPara_new()
            ' These flags are set on every call, also on a reused form, so a subSet from an
            ' earlier call does not carry over: FetchLiveLinesOrErrorLinesTooWithKeyedTotals
            ' relies on gblnSIIRE_ERR going back to True.
            .gintTABLE = 36 : .gblnGeT明細 = True : .gblnGet合計 = True : .gblnFrmDisp = True : .gblnSIIRE_ERR = True
            ' All 57 明細 entries (0-56) and, below, all 49 total entries (0-48) are marked to be
            ' fetched.
            For intI As Integer = 0 To 56
                .gPara取得M(intI).blnGetFlag = True
            Next
            For intI As Integer = 0 To 48
                .gPara取得T(intI).blnGetFlag = True
            Next
            ' subSet runs after the defaults, so it can override any of them, and before
            ' ShowDialog, after which the results are read.
            subSet(frm)
            .ShowDialog()
        End With
        Return frm
    End Function

    Private Function fncDenp(ByVal dtb As DataTable) As String
        ' Slip numbers are sorted as strings, so the result does not depend on row order; "10"
        ' would sort before "2", which the small numbers here never meet.
        Return String.Join(" ", dtb.Rows.Cast(Of DataRow).Select(Function(r) r("DENP").ToString).OrderBy(Function(s) s))
    End Function

    <Test> Public Sub FetchNarrowsToRangesAndChosenCodes()
        AddLine("DENP", 1, "SEQ", 1, "BUMON", 10)
        AddLine("DENP", 2, "SEQ", 2, "BUMON", 20, "SIIRE", 200)
        AddLine("DENP", 3, "SEQ", 3, "BUMON", 10, "TENPO", 2)
        AddLine("DENP", 4, "SEQ", 4, "BUMON", 10, "TENPO", 3)
        ' 部門 is on the lines only, so the totals keep slip 2.
        Dim frm As Frmモニター明細 = fncFetch(Sub(f)
                                                ' Item 3 limits stores to 1-2 and item 6 limits 部門
                                                ' to 10: slip 2 (部門 20) and slip 4 (store 3) drop
                                                ' from the lines, leaving "1 3".
                                                f.gPara基本(3) = New Frmモニター明細.udtPara基本 With {.blnWhereFlag = True, .lngFrom = 1, .lngTo = 2}
                                                f.gPara基本(6) = New Frmモニター明細.udtPara基本 With {.blnWhereFlag = True, .lngFrom = 10, .lngTo = 10}
                                            End Sub)
        Assert.AreEqual("1 3", fncDenp(frm.gdtbOutTableM))
        Assert.AreEqual("1 2 3", fncDenp(frm.gdtbOutTableT))
        Assert.AreEqual(2, frm.gintRowCoM)
        Assert.AreEqual(3, frm.gintRowCoT)
        ' Chosen stores replace the store range the host also flags.
        frm = fncFetch(Sub(f)
                           ' Only the first mintTENPO_Free_MAX entries of mudtTENPO_SET count,
                           ' stores 1 and 3: slip 3 in store 2 drops, and slips 1, 2 (store 1) and
                           ' 4 (store 3) remain although item 3 is flagged.
                           f.gPara基本(3).blnWhereFlag = True
                           f.mblnTenpoFree = True
                           f.mudtTENPO_SET = {1, 3, 2}
                           f.mintTENPO_Free_MAX = 2
                       End Sub)
        Assert.AreEqual("1 2 4", fncDenp(frm.gdtbOutTableM))
        Assert.AreEqual("1 2 4", fncDenp(frm.gdtbOutTableT))
        ' With the supplier flag on and no supplier chosen, neither table gets a row.
        frm = fncFetch(Sub(f) f.mblnSiireFree = True)
        Assert.AreEqual(0, frm.gdtbOutTableM.Rows.Count + frm.gdtbOutTableT.Rows.Count)
    End Sub

    <Test> Public Sub FetchOrdersByOrderNumbersThenLine()
        AddLine("TENPO", 1, "DENP", 2, "SEQ", 1, "GYO", 1)
        AddLine("TENPO", 2, "DENP", 1, "SEQ", 1, "GYO", 2)
        AddLine("TENPO", 2, "DENP", 1, "SEQ", 1, "GYO", 1)
        AddLine("TENPO", 1, "DENP", 1, "SEQ", 2, "GYO", 1)
        Dim frm As Frmモニター明細 = fncFetch(Sub(f)
                                                ' Item 20 is ordered first and item 3 second; the
                                                ' result sorts by slip, then store, then line: slip
                                                ' 1 in store 1 comes before slip 1 in store 2 even
                                                ' though its SEQ is higher.
                                                f.gPara基本(20).intOrderBy = 1
                                                f.gPara基本(3).intOrderBy = 2
                                            End Sub)
        Assert.AreEqual("1-1-1 1-2-1 1-2-2 2-1-1", String.Join(" ", frm.gdtbOutTableM.Rows.Cast(Of DataRow).Select(Function(r) $"{r("DENP")}-{r("TENPO")}-{r("GYO")}")))
    End Sub

    <Test> Public Sub FetchLiveLinesOrErrorLinesTooWithKeyedTotals()
        AddLine("DENP", 1, "SEQ", 1, "DELDATE", 0)
        AddLine("DENP", 2, "SEQ", 2)
        Sql("UPDATE SIIREMON_T SET TKOSU = 3, TDKEIN = 2100, TUKEIN = 3000 WHERE DENP = 2")
        ' gblnSIIRE_ERR False fetches the live line only: slip 1 (DELDATE 0), not the error line,
        ' slip 2.
        Dim frm As Frmモニター明細 = fncFetch(Sub(f) f.gblnSIIRE_ERR = False)
        Assert.AreEqual("1", fncDenp(frm.gdtbOutTableM))
        ' The same form again, as the host reuses it.
        fncFetch(Sub(f) Return, frm)
        Assert.AreEqual("1 2", fncDenp(frm.gdtbOutTableM))
        ' The totals table is keyed on these eight columns in this order, which is what lets
        ' Rows.Find below take a line's values.
        Assert.AreEqual({"KAISYA", "S_DATE", "TENPO", "KUBN", "SIIRE", "SEQ", "DDATE", "DENP"}, frm.gdtbOutTableT.PrimaryKey.Select(Function(c) c.ColumnName.ToUpper).ToArray)
        Dim dtr As DataRow = frm.gdtbOutTableM.Rows(1)
        ' The key values come from the second line row, with the company taken from gintIni会社 as
        ' fncFetch set it.
        Dim dtrT As DataRow = frm.gdtbOutTableT.Rows.Find({gintIni会社, dtr("S_DATE"), dtr("TENPO"), dtr("KUBN"), dtr("SIIRE"), dtr("SEQ"), dtr("DDATE"), dtr("DENP")})
        ' Totals come back as Decimal, hence 3D, 2100D and 3000D from the update above.
        Assert.AreEqual(3D, dtrT("TKOSU"))
        Assert.AreEqual(2100D, dtrT("TDKEIN"))
        Assert.AreEqual(3000D, dtrT("TUKEIN"))
    End Sub
End Class
