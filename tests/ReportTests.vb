Option Strict On
Option Explicit On

' Report output: F5 preview, F6 print at once and F7 PDF through the program, then the rules of
' RptSK0305_Out and its layout, run straight on monitor tables filled here.
<TestFixture>
Public Class ReportTests
    <SetUp> Public Sub Init()
        WriteIni()
        ClearData()
        Sql("INSERT INTO TENPO (KAISYA, CD, NM) VALUES (1, 1, '本店'), (1, 2, '駅前店')")
        Sql("INSERT INTO SIIRE (KAISYA, CD, NM) VALUES (1, 100, '山田商事'), (1, 200, '帳合物産')")
        Sql("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM) VALUES (1, 0, 4900000000001, 'ボールペン黒')")
        ' Store 1: slip 1001 with two lines, slip 1002 with one; store 2: slip 1002 again; a live line.
        AddLine()
        AddLine("GYO", 2, "KOSU", 3D, "DKEIN", 2100D, "UKEIN", 3000D)
        AddLine("DENP", 1002, "SEQ", 2, "CYOUAI", 200)
        AddLine("TENPO", 2, "DENP", 1002, "SEQ", 3)
        AddLine("TENPO", 2, "DENP", 1003, "SEQ", 4, "DELDATE", 0)
    End Sub

    <Test> Public Sub F5ShowsThePreview()
        Dim intSeq As Integer = fncPrintSeq() + 1
        Dim strText As String = Nothing
        gOnForm = Sub(frm)
                      Dim vw = frm.Controls.OfType(Of DataDynamics.ActiveReports.Viewer.Viewer).FirstOrDefault
                      If vw Is Nothing OrElse vw.Document Is Nothing Then Return
                      strText = String.Join(vbLf, vw.Document.Pages)
                      frm.Close()
                  End Sub
        RunProgram(Sub() subGo(5))
        subAssertReport(strText, intSeq)
    End Sub

    <Test> Public Sub F6PrintsAtOnce()
        Dim strFile As String = DataDynamics.ActiveReports.Document.Document.PRINTER_FILE
        Dim lstMsg As New List(Of String)
        Dim intSeq As Integer = fncPrintSeq() + 1
        File.Delete(strFile)
        RunProgram(Sub()
                       subWatch(gFrmプリント範囲.CntFP, lstMsg)
                       subGo(6)
                   End Sub)
        StringAssert.StartsWith("プリンター: ", File.ReadAllText(strFile))
        subAssertReport(File.ReadAllText(strFile), intSeq)
        Dim str24 As String = fncMsg(24), str25 As String = fncMsg(25)
        Assert.That(lstMsg.IndexOf(str24), [Is].GreaterThanOrEqualTo(0).And.LessThan(lstMsg.IndexOf(str25)))
    End Sub

    <Test> Public Sub F7WritesThePdf()
        Dim strFile As String = Path.Combine(Path.GetTempPath, "sk0305-f7.pdf")
        Dim intSeq As Integer = fncPrintSeq() + 1
        File.Delete(strFile)
        RunProgram(Sub() subGo(7), New TestCommDB With {.mstrAnswer = strFile})
        subAssertReport(fncRun("pdftotext", "-layout """ & strFile & """ -"), intSeq)
    End Sub

    ''' <summary>A range that holds only a live line is no data: the message, and no file.</summary>
    <Test> Public Sub F7WithOnlyALiveLineSaysNoData()
        Dim strFile As String = Path.Combine(Path.GetTempPath, "sk0305-f7-empty.pdf")
        File.Delete(strFile)
        RunProgram(Sub()
                       gFrmプリント範囲.txtレポートFrom.Text = "1003"
                       gFrmプリント範囲.txtレポートTo.Text = "1003"
                       subGo(7)
                       Assert.IsTrue(gFrmプリント範囲.Visible)
                   End Sub, New TestCommDB With {.mstrAnswer = strFile})
        Assert.AreEqual({fncMsg(15)}, gMsgBoxes.ToArray)
        Assert.IsFalse(File.Exists(strFile))
    End Sub

    <Test> Public Sub F7CancelledWritesNothing()
        Dim strFile As String = Path.Combine(Path.GetTempPath, "sk0305-f7-cancel.pdf")
        Dim intSeq As Integer = fncPrintSeq()
        File.Delete(strFile)
        RunProgram(Sub()
                       subGo(7)
                       Assert.AreEqual(fncMsg(22), gFrmプリント範囲.CntFP.mcntFPstrMsg)
                   End Sub, New TestCommDB With {.mstrAnswer = Nothing})
        Assert.IsFalse(File.Exists(strFile))
        Assert.AreEqual(intSeq, fncPrintSeq())
    End Sub

    ''' <summary>
    ''' A store change breaks the slip group too, each store ends with its totals, the header
    ''' shows the print number (not a line's SEQ) on every page, and pages count up.
    ''' </summary>
    <Test> Public Sub GroupsTotalsAndPages()
        subReportSetUp()
        Dim strText As String = String.Join(vbLf, fncReport())
        Assert.AreEqual(3, Text.RegularExpressions.Regex.Matches(strText, "(?m)^2026/12/01 2026/11/30 09:30:15 仕入 100[12] 100 山田商事 1 [123]$").Count)
        Dim intPos As Integer = 0
        For Each strPart As String In {"店舗 1 本店", "仕入 1001", "1 4900000000001 ボールペン黒 0 2 700 1,400 1,000 2,000 外 30.00% エラー",
                "仕入 1002", "店舗計 7 4,900 7,000", "店舗 2 駅前店", "仕入 1002", "店舗計 2 1,400 2,000"}
            intPos = strText.IndexOf(strPart, intPos)
            Assert.That(intPos, [Is].GreaterThanOrEqualTo(0), strPart)
        Next
        StringAssert.DoesNotContain("1003", strText)

        For i As Integer = 2 To 30
            AddLine("GYO", i + 1)
        Next
        Dim lstPage As List(Of String) = fncReport()
        Assert.That(lstPage.Count, [Is].GreaterThan(2))
        For i As Integer = 1 To lstPage.Count
            StringAssert.StartsWith("プログラムID : SK0305 仕入モニターエラー 印字No : 123" & vbLf, lstPage(i - 1))
            StringAssert.Contains(lstPage.Count & " 頁中 " & i & " 頁", lstPage(i - 1))
        Next
        Assert.AreEqual(33, Text.RegularExpressions.Regex.Matches(String.Join(vbLf, lstPage), "ボールペン黒").Count)
    End Sub

    ''' <summary>
    ''' 下代表示 0 hides the cost columns, 帳合先 1 shows the 帳合先 columns, TotalPage 1 shows the
    ''' running page alone, and only the chosen criteria and radio groups are shown.
    ''' </summary>
    <Test> Public Sub SwitchesShowAndHideColumns()
        subReportSetUp()
        Dim strText As String = String.Join(vbLf, fncReport())
        StringAssert.Contains("原単価 原価金額", strText)
        StringAssert.DoesNotContain("帳合", strText)
        StringAssert.DoesNotContain("から", strText)

        gintIni下代表示 = 0
        gintIniCYOUAI = 1
        gintIniTotalPage = 1
        With gFrmプリント範囲
            .gudt項目Data(1) = New udt項目Data With {.mintFlag = 1, .mstrName = "店舗コード*:", .mintPosY = 110, .mintToTxtFlag = 1}
            .gudt項目Data(7) = New udt項目Data With {.mintFlag = 1, .mstrName = "仕入先*:", .mintPosY = 210}
            .txt店舗From.Text = "1"
            .txt店舗To.Text = "2"
            .txt仕入先From.Text = "100"
        End With
        gudtラジオボックス項目Data(2) = New udtボックス項目Data With {.mintFlag = 1, .mstrGbxNm = "期間指定", .mstrchkNm2 = "週"}
        gintRbn2_Type = 2
        strText = String.Join(vbLf, fncReport())
        StringAssert.DoesNotContain("原単価", strText)
        StringAssert.DoesNotContain("1,400 1,000", strText)
        StringAssert.Contains("店舗計 7 7,000", strText)
        StringAssert.Contains("帳合先 帳合先名称", strText)
        StringAssert.Contains("仕入 1002 100 山田商事 1 200 帳合物産 2", strText)
        StringAssert.IsMatch("(?m)^印字日時 : .* 1 頁$", strText)
        StringAssert.DoesNotContain("頁中", strText)
        StringAssert.Contains("店舗コード: 1 から 2" & vbLf & "仕入先: 100" & vbLf & "期間指定  週", strText)
    End Sub

    ''' <summary>Puts the lines' 処理日 (December 2026) in the range and presses the key.</summary>
    Private Sub subGo(ByVal intKey As Integer)
        gFrmプリント範囲.txt日付From.Text = "2026/12/01"
        gFrmプリント範囲.txt日付To.Text = "2026/12/31"
        gFrmプリント範囲.subFkey_Go(intKey)
    End Sub

    ''' <summary>The globals the report reads, as the program sets them, for a run straight on the tables.</summary>
    Private Sub subReportSetUp()
        gobjCommDB = New clsCommDB With {.mcnnMate = New OracleConnection(CONNECT), .mintPrintSEQ_999 = 123}
        gobjCommDB.mcnnMate.Open()
        gobjSyohn = New clsSyohn With {.mcnnMate = gobjCommDB.mcnnMate}
        gobjTenpo = New clsMaster With {.mcnnMate = gobjCommDB.mcnnMate}
        gobjBumon = gobjTenpo
        gFrmMs_Get = gobjTenpo
        gcntFP = New CntFP
        gFrmプリント範囲 = New Frmプリント範囲
        gFrmプリント範囲.gudt項目Data = New udt項目Data(23) {}
        gFrmプリント範囲.lbl年月.Visible = False
        gudtラジオボックス項目Data = New udtボックス項目Data(3) {}
        gudt帳票ヘッダー項目Data(1) = New udt帳票ヘッダー項目Data With {.mstrHeaderNm20 = "原単価", .mstrHeaderNm21 = "原価金額", .mstrHeaderNm25 = "帳合先", .mstrHeaderNm26 = "帳合先名称"}
        gintIni会社 = 1
        gintIni処理店舗 = 99999
        gintIni下代表示 = 1
        gintIniCYOUAI = 0
        gintIniTotalPage = 0
        gHeaderTitle = "仕入モニターエラー"
    End Sub

    ''' <summary>Runs the report on the error lines as the data fetch leaves them; its pages as text.</summary>
    Private Function fncReport() As List(Of String)
        gDBTableM = Sql("SELECT * FROM SIIREMON_M WHERE DELDATE = 99999999 ORDER BY TENPO, S_DATE, KUBN, SIIRE, DENP, GYO")
        gDBTableT = Sql("SELECT * FROM SIIREMON_T")
        gDBTableT.PrimaryKey = {"KAISYA", "S_DATE", "TENPO", "KUBN", "SIIRE", "SEQ", "DDATE", "DENP"}.Select(Function(c) gDBTableT.Columns(c)).ToArray
        Dim rpt As New RptSK0305_Out
        rpt.Run()
        Return rpt.Document.Pages.Select(Function(p) p.ToString).ToList
    End Function

    ''' <summary>Checks the SetUp data's report put out by a job: header, criteria, headings, lines, totals.</summary>
    Private Sub subAssertReport(ByVal strText As String, ByVal intSeq As Integer)
        Assert.IsNotNull(strText, "no report")
        strText = Text.RegularExpressions.Regex.Replace(strText, "[ \t]+", "")
        For Each strPart As String In {"仕入モニターエラー", "プログラムID:SK0305", "印字No:" & intSeq, "印字日時:" & Format(Now, "yyyy年MM月dd日"),
                "1頁中1頁", "店舗コード:", "処理日:", "店舗1本店", "店舗2駅前店", "2026/12/012026/11/3009:30:15仕入1001100山田商事",
                "14900000000001ボールペン黒027001,4001,0002,000外30.00%エラー", "店舗計74,9007,000", "店舗計21,4002,000"}
            StringAssert.Contains(strPart, strText)
        Next
    End Sub

    ''' <summary>Runs a command (pdftotext, pdfinfo) and returns what it prints.</summary>
    Private Function fncRun(ByVal strCmd As String, ByVal strArgs As String) As String
        Return Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(strCmd, strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd
    End Function

    Private Function fncPrintSeq() As Integer
        Return CInt(Sql("SELECT SEQ FROM PRINTSEQ WHERE KAISYA = 1 AND PGMID = 'SK0305'").Rows(0)(0))
    End Function

    Private Function fncMsg(ByVal intNo As Integer) As String
        Return CStr(Sql("SELECT MSG FROM MESSAGE WHERE NO = :NO", "NO", intNo).Rows(0)(0))
    End Function

    ''' <summary>Records every text that the control or one inside it shows from now on.</summary>
    Private Sub subWatch(ByVal ctl As Control, ByVal lst As List(Of String))
        AddHandler ctl.TextChanged, Sub(s, e) lst.Add(CType(s, Control).Text)
        For Each c As Control In ctl.Controls
            subWatch(c, lst)
        Next
    End Sub
End Class
