<TestFixture>
Public Class CommonTests
    <SetUp> Public Sub Init()
        WriteIni()
    End Sub

    <Test> Public Sub StartReadsSettingsAndEndWritesThemBack()
        WriteIni("Xml担当者", "00007", "XmlCSV_WRITE_PATHLast", "")
        RunProgram(Sub()
                       Assert.AreEqual(7, glngIni担当者)
                       Assert.AreEqual(99999, gintIni処理店舗)
                       gFrmプリント範囲.glngIni担当者 = 12
                   End Sub)
        Dim doc As New Xml.XmlDocument
        doc.Load(IniFile)
        Assert.AreEqual("00012", doc.DocumentElement("Xml担当者").InnerText)
    End Sub
End Class
