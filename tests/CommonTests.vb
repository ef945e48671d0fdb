' The program's start and end, its common services and master look-ups.
<TestFixture>
Public Class CommonTests
    ''' <summary>
    ''' The item-definition file under INI. The first test deletes it so that a start has to write
    ''' it anew and the next start reads it back.
    ''' </summary>
    Private Const DEF_FILE As String = "SK0305_仕入モニターエラー.xml"

    ''' <summary>
    ''' Runs before every test, so each test begins from what WriteIni and ClearData leave, whatever
    ''' an earlier test wrote back.
    ''' </summary>
    <SetUp> Public Sub Init()
        WriteIni()
        ClearData()
    End Sub

    ''' <summary>Opens the common services on the test database as Load does.</summary>
    Private Sub OpenCommDB()
        ' Both pfc共通開始 and pfcDBOpen must succeed before any look-up. Company 1 matches the KAISYA
        ' 1 rows the tests insert.
        gobjCommDB = New clsCommDB With {.mstrPATH = Application.StartupPath}
        Assert.IsTrue(gobjCommDB.pfc共通開始(Nothing))
        Assert.IsTrue(gobjCommDB.pfcDBOpen())
        gintIni会社 = 1
    End Sub

    <Test> Public Sub StartReadsSettingsAndEndWritesThemBack()
        Dim defFile As String = Path.Combine(Application.StartupPath, "INI", DEF_FILE)
        File.Delete(defFile)
        ' 担当者 is written as "00007" and read as 7, and 12 is written back as "00012", so the file
        ' keeps it padded to five digits.
        WriteIni("Xml担当者", "00007", "XmlCSV_WRITE_PATHLast", "")
        Sql("UPDATE SNAME SET VALUE1 = 1 WHERE KAISYA = 1 AND MAIN = 999 AND SUB IN (28, 49)")
        ' One name row for MAIN 8 SUB 5 checks the look-up both ways: that pair gives its name,
        ' and the absent SUB 6 gives an empty string.
        Sql("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 8, 5, '紺')")
        RunProgram(Sub()
                       Assert.AreEqual(7, glngIni担当者)
                       Assert.AreEqual(99999, gintIni処理店舗)
                       Assert.AreEqual("株式会社サンプル商事", gstrName)
                       Assert.AreEqual(4, gint期首)
                       Assert.AreEqual(1, gintIniCYOUAI)
                       Assert.AreEqual(1, gintColor_Select)
                       Assert.AreEqual(0, gintSize_Select)
                       Assert.AreEqual("紺", gfncその他名取得(8, 5))
                       Assert.AreEqual("", gfncその他名取得(8, 6))
                       Assert.AreEqual("店舗", gudt項目Data(ConKey01).mstrNoteContents.Trim)
                       ' Values changed while the program runs are expected in the settings file
                       ' after it ends, which the checks below read back.
                       gFrmプリント範囲.glngIni担当者 = 12
                       gstrIniCSV_WRITE_PATHLast = "/tmp/csv"
                   End Sub)
        Dim doc As New Xml.XmlDocument
        ' The settings file is read with Shift_JIS so that the Japanese element names match.
        doc.LoadXml(File.ReadAllText(IniFile, Text.Encoding.GetEncoding("Shift_JIS")))
        Assert.AreEqual("00012", doc.DocumentElement("Xml担当者").InnerText)
        Assert.AreEqual("/tmp/csv", doc.DocumentElement("XmlCSV_WRITE_PATHLast").InnerText)
        ' The definition written at the first start is read at the next.
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        ' Changing a caption in the written definition and seeing it at the next start shows that
        ' the file supplies the captions once it exists.
        File.WriteAllText(defFile, File.ReadAllText(defFile, enc).Replace("店舗コード*:", "店コード*:"), enc)
        RunProgram(Sub() Assert.AreEqual("店コード*:", gudt項目Data(ConKey01).mstrName.Trim))
    End Sub

    <Test> Public Sub MissingSettingsFileRefusesTheStart()
        File.Delete(IniFile)
        ' With no settings file, the common start is expected to return False.
        Assert.IsFalse(New clsCommDB With {.mstrPATH = Application.StartupPath}.pfc共通開始(Nothing))
    End Sub

    <Test> Public Sub MessagesAreReadByNumber()
        OpenCommDB()
        ' FncGET_MSG(first, last) is expected to join the messages of that number range with new
        ' lines into mstrMsg_1. 15 to 15 gives one, 24 to 25 gives two, and number 1 gives False.
        Assert.IsTrue(gobjCommDB.FncGET_MSG(15, 15))
        Assert.AreEqual("該当するデータがありません。", gobjCommDB.mstrMsg_1)
        Assert.IsTrue(gobjCommDB.FncGET_MSG(24, 25))
        Assert.AreEqual("印刷中です。しばらくお待ちください。" & vbNewLine & "印刷が終了しました。", gobjCommDB.mstrMsg_1)
        Assert.IsFalse(gobjCommDB.FncGET_MSG(1, 1))
    End Sub

    <Test> Public Sub MastersAndNamesAreLookedUp()
        OpenCommDB()
        ' Both rows carry 3. With company 1 the look-up is expected to give 本店, not the other
        ' row's name; code 4, absent, gives "".
        Sql("INSERT INTO TENPO VALUES (1, 3, '本店'), (2, 3, '他社店')")
        ' Asked for shop 3, 49001 (stored with 0) is found, but 49002 (stored with 3) is found
        ' only once mintSyohnTenpoLock is 1.
        Sql("INSERT INTO SYOHN VALUES (1, 0, 49001, '共通品'), (1, 3, 49002, '店別品')")
        gobjTenpo = New clsMaster With {.mcnnMate = gobjCommDB.mcnnMate}
        Assert.AreEqual("本店", FncTenpo_Nm_Get(3))
        Assert.AreEqual("", FncTenpo_Nm_Get(4))
        gobjSyohn = New clsSyohn With {.mcnnMate = gobjCommDB.mcnnMate}
        With gobjSyohn
            .mudtSYOHN(0).mintKAISYA = 1 : .mudtSYOHN(0).mintTENPO = 3 : .mudtSYOHN(0).mlngCD = 49001
            Assert.IsTrue(.fnc商品_get())
            Assert.AreEqual("共通品", .mudtSYOHN(0).mstrNM)
            .mudtSYOHN(0).mlngCD = 49002
            Assert.IsFalse(.fnc商品_get())
            .mintSyohnTenpoLock = 1
            Assert.IsTrue(.fnc商品_get())
            Assert.AreEqual("店別品", .mudtSYOHN(0).mstrNM)
        End With
        gobjSystm = New clsSystm With {.mcnnMate = gobjCommDB.mcnnMate}
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = 2
        ' No system row exists for company 2, so the get returns False and mstrNM stays empty
        ' after the clear.
        Assert.IsFalse(gobjSystm.fncシステム_get())
        Assert.AreEqual("", gobjSystm.mudtSYSTM(0).mstrNM)
    End Sub

    <Test> Public Sub SaveDialogStatusAndLineWriting()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "sk0305-save")
        Directory.CreateDirectory(dir)
        ' Status is expected to be 1 while mstrAnswer is unset and 0 once it names a path. "out"
        ' comes back as out.csv, and its folder becomes the write path.
        Dim commDB As New TestCommDB With {.mstrCSV_Write_Filter_Chk = ".CSV"}
        commDB.pfcCSV_Write_Main()
        Assert.AreEqual(1, commDB.mintCSV_Write_Status)
        commDB.mstrAnswer = Path.Combine(dir, "out")
        commDB.pfcCSV_Write_Main()
        Assert.AreEqual(0, commDB.mintCSV_Write_Status)
        Assert.AreEqual(Path.Combine(dir, "out.csv"), commDB.mstrCSV_Write_File_Name)
        Assert.AreEqual(dir, commDB.mstrCSV_Write_Path)
        ' The Boolean chooses appending: True adds "1," after "店舗,", and False starts the file
        ' over with "新". Each item ends with a new line.
        Assert.IsTrue(commDB.pfcCSV_Write_Item("SK0305", False, "店舗,"))
        Assert.IsTrue(commDB.pfcCSV_Write_Item("SK0305", True, "1,"))
        Assert.AreEqual("店舗," & Environment.NewLine & "1," & Environment.NewLine, File.ReadAllText(commDB.mstrCSV_Write_File_Name, Text.Encoding.GetEncoding("Shift_JIS")))
        Assert.IsTrue(commDB.pfcCSV_Write_Item("SK0305", False, "新"))
        Assert.AreEqual("新" & Environment.NewLine, File.ReadAllText(commDB.mstrCSV_Write_File_Name, Text.Encoding.GetEncoding("Shift_JIS")))
        ' Holding the file with FileShare.None makes choosing it give status 2 and makes writing
        ' to it return False.
        Using New FileStream(commDB.mstrCSV_Write_File_Name, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            commDB.mstrAnswer = commDB.mstrCSV_Write_File_Name
            commDB.pfcCSV_Write_Main()
            Assert.AreEqual(2, commDB.mintCSV_Write_Status)
            Assert.IsFalse(commDB.pfcCSV_Write_Item("SK0305", True, "x"))
        End Using
        ' A path in a folder that does not exist is expected to give a status other than 0 and 2,
        ' which tells it apart from a locked file.
        commDB.mstrAnswer = Path.Combine(dir, "none", "out.csv")
        commDB.pfcCSV_Write_Main()
        Assert.AreNotEqual(0, commDB.mintCSV_Write_Status)
        Assert.AreNotEqual(2, commDB.mintCSV_Write_Status)
    End Sub
End Class
