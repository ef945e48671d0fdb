
' Shared test helpers: the test database, the settings file and a run of the whole program in this
' process with a scenario played on the range screen.
Public Module TestSupport
    Public ReadOnly CONNECT As String = "Data Source=localhost:5432/" & If(Environment.GetEnvironmentVariable("SK0305_TEST_DB"), "sk0305_test") & ";User Id=sk0305;Password=sk0305"
    ''' <summary>Texts of the message boxes closed during the last run.</summary>
    Public gMsgBoxes As New List(Of String)
    ''' <summary>Called with each other form that opens during a run (preview, dialogs); it must close it.</summary>
    Public gOnForm As Action(Of Form)

    ''' <summary>Runs SQL on the test database with name, value parameter pairs.</summary>
    Public Function Sql(ByVal strSQL As String, ByVal ParamArray para() As Object) As DataTable
        Using cnn As New OracleConnection(CONNECT)
            cnn.Open()
            Return gfncSelect(cnn, strSQL, para)
        End Using
    End Function

    ''' <summary>Empties the master and monitor tables and puts the switches back to 0.</summary>
    Public Sub ClearData()
        Sql("TRUNCATE TENPO, BUMON, SIIRE, MAKER, TANTO, SYOHN, SIIREMON_M, SIIREMON_T")
        Sql("DELETE FROM SNAME WHERE MAIN <> 999")
        Sql("UPDATE SNAME SET VALUE1 = 0")
    End Sub

    ''' <summary>Adds one monitor line (and its slip total) with the given columns over the defaults.</summary>
    Public Sub AddLine(ByVal ParamArray cols() As Object)
        Dim v As New Dictionary(Of String, Object) From {
            {"KAISYA", 1}, {"TENPO", 1}, {"S_DATE", 20261201}, {"DDATE", 20261130}, {"KOSTIME", 93015}, {"KUBN", 1},
            {"DENP", 1001}, {"SIIRE", 100}, {"SEQ", 1}, {"GYO", 1}, {"DELDATE", 99999999}, {"TANTO", 1},
            {"JAN", 4900000000001L}, {"KOSU", 2D}, {"DKINN", 700D}, {"DKEIN", 1400D}, {"UKINN", 1000D}, {"UKEIN", 2000D}}
        For i As Integer = 0 To cols.Length - 1 Step 2
            v(CStr(cols(i))) = cols(i + 1)
        Next
        Dim para As New List(Of Object)
        For Each kv In v
            para.Add(kv.Key) : para.Add(kv.Value)
        Next
        Sql("INSERT INTO SIIREMON_M (" & String.Join(",", v.Keys) & ") VALUES (:" & String.Join(",:", v.Keys) & ")", para.ToArray)
        Sql("INSERT INTO SIIREMON_T (KAISYA, S_DATE, TENPO, KUBN, SIIRE, SEQ, DDATE, DENP) VALUES (:KAISYA, :S_DATE, :TENPO, :KUBN, :SIIRE, :SEQ, :DDATE, :DENP) ON CONFLICT DO NOTHING",
            "KAISYA", v("KAISYA"), "S_DATE", v("S_DATE"), "TENPO", v("TENPO"), "KUBN", v("KUBN"), "SIIRE", v("SIIRE"), "SEQ", v("SEQ"), "DDATE", v("DDATE"), "DENP", v("DENP"))
    End Sub

    ''' <summary>The settings file of the program's start-up folder.</summary>
    Public ReadOnly Property IniFile As String
        Get
            Return Path.Combine(Application.StartupPath, "INI", "初期設定.xml")
        End Get
    End Property

    ''' <summary>
    ''' Writes the shipped settings file, pointed at the test database, with changes (element,
    ''' value), and removes the screen definition so that the next start writes the default.
    ''' </summary>
    Public Sub WriteIni(ByVal ParamArray changes() As String)
        File.Delete(Path.Combine(Application.StartupPath, "INI", "SK0305_仕入モニターエラー.xml"))
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        Dim doc As New Xml.XmlDocument
        Using r As New StreamReader(Path.Combine(Application.StartupPath, "..", "..", "..", "..", "src", "INI", "初期設定.xml"), enc)
            doc.Load(r)
        End Using
        doc.DocumentElement("Xmlオラクル").InnerText = CONNECT
        For i As Integer = 0 To changes.Length - 1 Step 2
            doc.DocumentElement(changes(i)).InnerText = changes(i + 1)
        Next
        Using w As New StreamWriter(IniFile, False, enc)
            doc.Save(w)
        End Using
    End Sub

    ''' <summary>
    ''' Starts the program as Main does, with new globals and commDB, plays scenario on the range
    ''' screen once it is shown, then presses F1 and waits for the program to end. Rethrows what
    ''' the scenario threw.
    ''' </summary>
    Public Sub RunProgram(ByVal scenario As Action, Optional ByVal commDB As clsCommDB = Nothing)
        gobjCommDB = If(commDB, New clsCommDB)
        mcnnMate = New OracleConnection
        gobjTenpo = New clsMaster : gobjBumon = New clsMaster : gobjTanto = New clsMaster : gobjKyaku = New clsMaster
        gobjSystm = New clsSystm : gobjSyohn = New clsSyohn : gobjSNAME = New clsSNAME : gFrmMs_Get = New clsMaster
        gFrmモニター明細 = New Frmモニター明細
        gFrmプリント範囲 = New Frmプリント範囲
        gMsgBoxes.Clear()
        Dim failure As Exception = Nothing
        Dim frm As Frmプリント範囲 = gFrmプリント範囲
        AddHandler frm.Shown, Sub() frm.BeginInvoke(New Action(
            Sub()
                Try
                    scenario()
                Catch ex As Exception
                    failure = ex
                End Try
                frm.subFkey_Go(1)
            End Sub))
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, AddressOf CloseOthers
        tmr.Start()
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, ev)
                                                                    failure = ev.Exception
                                                                    Application.Exit()
                                                                End Sub
        AddHandler Application.ThreadException, onError
        Try
            Application.Run(New mFrmSK0305)
        Finally
            tmr.Dispose()
            RemoveHandler Application.ThreadException, onError
            gOnForm = Nothing
        End Try
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Closes message boxes (keeping their text) and hands other new forms to gOnForm.</summary>
    Private Sub CloseOthers(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If TypeOf frm Is mFrmSK0305 OrElse TypeOf frm Is Frmプリント範囲 OrElse Not frm.Visible Then Continue For
            Dim fld = frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If fld IsNot Nothing Then
                gMsgBoxes.Add(CStr(fld.GetValue(frm)))
                frm.Close()
            ElseIf gOnForm IsNot Nothing Then
                gOnForm(frm)
            End If
        Next
    End Sub
End Module

''' <summary>The program's common services with the save dialog answered by the test.</summary>
Public Class TestCommDB
    Inherits clsCommDB
    ''' <summary>The file the user picks; Nothing cancels.</summary>
    Public mstrAnswer As String
    Protected Overrides Function fncShowDialog(ByVal dlg As SaveFileDialog) As DialogResult
        If mstrAnswer Is Nothing Then Return DialogResult.Cancel
        dlg.FileName = mstrAnswer
        Return DialogResult.OK
    End Function
End Class
