' Produces a report of detail rows: the host form opens or reuses the shared database connection,
' copies start-up settings and system values into module globals, and loads a Shift_JIS
' screen-definition XML, writing a default one first when it is missing. The comma-separated
' records of that XML are parsed by position into the global item, check-box, radio, header and
' command arrays. On Shown the host wires the shared print-range form's events to handlers here,
' sets up its header and function-key footer, and shows it modally, closing itself once that
' dialog returns. Function keys arrive in gFrmプリント範囲_Out, which checks for input errors, turns the
' text-box ranges into filter parameters on the shared monitor-detail form, and lets that form
' fetch the rows. It then keeps only rows whose DELDATE is 99999999 and previews, prints, exports
' a PDF or writes a CSV, passing everything through shared globals, so Load must finish before
' Shown and the filter builder must run after subPara_new.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Data.OracleClient

'*******************************
'   親リストFORMコントロールArray定義
'*******************************
Public Class mFrmSK0305
#Region " テーブルクラス宣言部 "
    ''' <summary>
    ''' True only when Load opened the connection itself because the shared mcnnMate was closed, and
    ''' FormClosed then closes it. When Load found the connection already open it reuses it, leaves
    ''' this False, and the connection stays open on exit.
    ''' </summary>
    Private mblnDBOpen As Boolean
#End Region

#Region " 画面項目定義Xml "
    'Xmlファイル名
    Private mstr画面定義_File As String = "\INI\SK0305_仕入モニターエラー.xml"
    ''' <summary>
    ''' Built in subXml_画面定義_Read as gstrAPL_PATH plus mstr画面定義_File; the relative part starts with
    ''' a backslash because StartupPath has no trailing separator. subXML_NoFile writes to this same
    ''' path, so the default it creates is what the next start reads.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' One encoding object serves both reading and writing the definition file, so the Japanese
    ''' labels are read back exactly as they were written.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Starts empty and is replaced by the deserialized file or filled by subXML_NoFile; each field
    ''' is a comma-separated record that subXml_to_項目Data splits and copies into the global arrays,
    ''' and its printer field also feeds header slot 11 in Shown.
    ''' </summary>
    Public mXml画面定義 As New XmlData
    ''' <summary>
    ''' Created once in New for the XmlData type and reused for the read in subXml_画面定義_Read and the
    ''' write in subXML_NoFile.
    ''' </summary>
    Private serializer As System.Xml.Serialization.XmlSerializer
#End Region

#Region " カウント変数定義部 "
    ''' <summary>
    ''' Set in Fncデータ取得実行 from the detail form's row counters, replacing any earlier value on each
    ''' run.
    ''' </summary>
    Private mdecRec_Cnt As Decimal
    ''' <summary>
    ''' Row count of gDBTableM after rows whose DELDATE is not 99999999 have been removed;
    ''' Fncデータ取得実行 tests it to choose between output and the no-data message.
    ''' </summary>
    Private mdecRec_Cnt_M As Decimal
    ''' <summary>
    ''' Taken straight from the detail form's gintRowCoT; the T table gets no DELDATE filter.
    ''' </summary>
    Private mdecRec_Cnt_T As Decimal
#End Region

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Raw command-line text captured in Load; subXml_to_項目Data splits it on commas into
    ''' gudtCommandData slots 1 to 5.
    ''' </summary>
    Private mstrCommand As String

    ''' <summary>
    ''' Key index of the field that last raised the Got event; a repeat with the same index returns
    ''' at once, and since it starts at 0 a first Got with index 0 is skipped as well.
    ''' </summary>
    Private mintBakGot_e As Integer
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False

    '*******************************
    '   メイン処理メニュー
    '*******************************
    Public Shared Sub Main()
        ' Application.Run blocks until this form closes, so the program lives exactly as long as
        ' the host form; the visible work happens in the modal print-range dialog it opens on
        ' Shown.
        Application.Run(New mFrmSK0305)
    End Sub

    ''' <summary>
    ''' Copies the session's operator zero-padded to five digits (42 becomes "00042"), the operator
    ''' level as one digit and the last CSV folder into the settings object before psb共通終了 runs,
    ''' then drops every shared helper and form reference. The operator changes on F1 in
    ''' gFrmプリント範囲_Out and the CSV folder only after a successful write, so this is where those
    ''' session values are handed to the settings object.
    ''' </summary>
    Private Sub mFrmSK0305_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '================================================================================
        '   機能：終了処理
        '   備考：
        '   変更：
        '================================================================================
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        'DBのクローズ
        gobjCommDB.psb共通終了()

        'オーナーオープンの時クローズ
        If mblnDBOpen = True Then
            ' Closed only when Load opened it; a connection that was already open at start is left
            ' open.
            gobjCommDB.mcnnMate.Close()
        End If

        'オブジェクトの解放
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjKyaku = Nothing
        gobjSNAME = Nothing

        gFrmMs_Get = Nothing

        ' After these assignments the shared forms are Nothing; gFrmプリント範囲_Lost checks for Nothing
        ' before using the form, so a late focus event does not fail.
        gFrmモニター明細 = Nothing
        gFrmプリント範囲 = Nothing

    End Sub

    ''' <summary>
    ''' Order matters: common start, then the connection, then handing that connection to every
    ''' helper object, and only then the lookups (system record, その他名 entries) that query through
    ''' those helpers. A failure of common start or of opening the database shows a message and ends
    ''' the process with End, so no later step runs. The screen definition is read here as well, so
    ''' the global item arrays are filled before Shown hands them to the print-range form.
    ''' </summary>
    Private Sub mFrmSK0305_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        '================================================================================
        '   機能：初期処理
        '   引数：なし
        '   戻値：なし
        '   備考：なし
        '================================================================================
        gstrVER = "Ver " & Me.ProductVersion
        ' gstrAPL_PATH is the base of the definition-file path built in subXml_画面定義_Read, so it
        ' must be set before that call.
        gstrAPL_PATH = Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH

        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' Both branches end with mcnnMate and gobjCommDB.mcnnMate pointing at the same connection:
        ' if it is closed, gobjCommDB opens one and it is copied back; otherwise the open one is
        ' pushed into gobjCommDB.
        If mcnnMate.State = ConnectionState.Closed Then

            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        'DB接続の為クラス変数設定
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Every helper object and both shared forms receive this same connection; gobjSystm and
        ' the two forms get only the connection, while gFrmプリント範囲 receives gobjCommDB separately
        ' below.
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKyaku.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmモニター明細.gcnnMate = gobjCommDB.mcnnMate

        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKyaku.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB


        'システム日付取得
        gobjCommDB.pfcGetSysdate()
        ' These database-side values hold only until the time initialisation further down replaces
        ' them with the local clock.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'ユーザー情報の設定
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        ' Each CInt, CLng or CBool here throws an InvalidCastException when the settings value is
        ' empty or not numeric, and nothing in Load catches it, so one malformed setting stops
        ' start-up.
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)

        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH

        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)

        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)

        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)
        ' Command returns the arguments after the program name as one string; it must be captured
        ' before subXml_画面定義_Read, because that call ends by splitting it into gudtCommandData.
        mstrCommand = Command()

        '画面定義を取得
        subXml_画面定義_Read()

        'システム情報の設定
        Call gobjSystm.subシステム_Clear_All()
        ' The company code goes into slot 0 as the lookup key before fncシステム_get, and the results
        ' are read back from the same slot. The address is the two address lines trimmed and
        ' joined with no separator, and the system name becomes gstrName, shown in header slot 1.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        Call gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        gstrSysADDR = gobjSystm.mudtSYSTM(0).mstrADDR1.Trim + gobjSystm.mudtSYSTM(0).mstrADDR2.Trim
        gstrSysNM = gobjSystm.mudtSYSTM(0).mstrNM
        gstrName = gstrSysNM
        gstrSysTel = gobjSystm.mudtSYSTM(0).mstrTEL

        '得意先情報その他情報取得

        gintIniCYOUAI = 0
        ' gintIniCYOUAI is set to 0 first so a missing entry leaves 0. Each lookup writes company,
        ' main 999 and a sub number into slot 0 and reads mdecVALUE1 only when fncその他名_get returns
        ' True; CInt on the Decimal rounds half to even, so 2.5 gives 2 and 3.5 gives 4. A value
        ' of 1 later adds the CYOUAI columns to both the CSV column row and each CSV line.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 28
            If .fncその他名_get = True Then
                gintIniCYOUAI = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
            ' Only mlngSUB changes for the second lookup; company and main 999 stay in slot 0 from
            ' the first. gint数量少数桁 gets no default here and keeps whatever value it had when the
            ' entry is missing.
            .mudtSNAME(0).mlngSUB = 34
            If .fncその他名_get = True Then
                gint数量少数桁 = CInt(.mudtSNAME(0).mdecVALUE1)
            End If

        End With
        ' Reset to 0 before the lookup, then copied into gobjSyohn so the product lookups made
        ' while writing CSV lines use the same value.
        gintSyohnTenpoLock = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get = True Then
                gintSyohnTenpoLock = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        'カラー
        gintColor_Select = 0
        'サイズ
        gintSize_Select = 0
        ' Both selects default to 0 just above; 0 makes the CSV show names looked up by COLONO and
        ' SIZENO, and any other value writes the raw COLOR and SSIZE columns.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            If .fncその他名_get = True Then
                gintColor_Select = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            If .fncその他名_get = True Then
                gintSize_Select = CInt(.mudtSNAME(0).mdecVALUE1)
            End If

        End With

        'クラス初期値設定
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        '時間の初期処理
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))
        ' The formats give an eight-digit yyyyMMdd number and a six-digit HHmmss number; for
        ' example 14:05:09 becomes 140509.
        gintSTART_Time = CInt(Format(Now, "HHmmss"))

        ' The shared tables gdtbSyohn_H and gdtbKyaku_H are emptied so no rows from an earlier
        ' state remain.
        gdtbSyohn_H.Clear()
        gdtbKyaku_H.Clear()

        'その他の名称をワークテーブルに取得
        Call subGetSnameNM()

    End Sub

    ''' <summary>
    ''' Runs once the host form is visible; the host only owns the print-range dialog. Every handler
    ''' is attached, the definition data and panels are set, and then ShowDialog blocks until the
    ''' dialog closes, after which the host closes and the application ends.
    ''' </summary>
    Private Sub FrmSK0305_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim intI As Integer

        With gFrmプリント範囲

            'AddHandlerでイベントを紐づける
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg

            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The print-range form gets the relative definition path, not the full one built in
            ' subXml_画面定義_Read.
            .mstr画面定義_File = mstr画面定義_File

            ReDim .gudtCommandData(gudtCommandData.Length)
            ' After the assignment the print-range form and the module refer to the same arrays,
            ' so later writes through either name, such as the default check-box state set below,
            ' are seen by both.
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            '画面タイトルを設定
            gHeaderTitle = gudt項目Data(ConTitle).mstrMemo1.TrimEnd
            ' ConTitle's Memo1 with trailing spaces trimmed, e.g. "仕入モニターエラー" from the default
            ' definition. The caption, the CSV and PDF file names and the CSV first line strip
            ' both full-width and half-width spaces from it, while the header panel shows it as
            ' is.
            .Text = gstrPGMID + Replace(Replace(gHeaderTitle, "　", ""), " ", "")
            'コントロールヘッダパネルの表示

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" shows 0 as "0" and 42 as "42"; slot 8 is rewritten below with "00000".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            ' Slot 11 is filled only when the definition names a printer, so an empty printer
            ' field leaves slot 11 as mcntHP_Init left it.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            'コントロールフッダパネルの表示
            .CntFP.mcntFP_Init()
            ' gcntFP gives other code access to this same footer panel through a global.
            gcntFP = .CntFP

            ' For each slot, mcntFPintF_FUNC is the enabled flag, the L and B names are the key
            ' label and caption, and the two colours are background and text; slot 0 is only
            ' enabled, with no label.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ


            ' F9 and F12 are set up but disabled here; F12 is also kept off in the Fkey overrides
            ' below.
            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black

            ' Slots 13 and 17 carry the labels "F1 " and "F5 " with a trailing space;
            ' gFrmプリント範囲_Out opens the settings dialog for 17 and has no case for 13.
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Copies the footer's enabled flags for slots 1 to 24 into the form's Fkey array
            ' before cntsubFP_Disp(1) draws the footer.
            For intI = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next
            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False
            ' The operator slot is rewritten zero-padded, so 42 becomes "00042", replacing the
            ' "####0" value set above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These override the copied flags: F3, F13 and F17 become active even though the
            ' footer drew them disabled, and F12 stays off. subFkey_Function then applies the
            ' final Fkey values.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(12) = False
            .Fkey(13) = True
            .Fkey(17) = True

            .subFkey_Function()

            ' Reads gudtCommandData(1), which subXml_to_項目Data filled from the command line during
            ' Load.
            Call subCommand_処理()

            '各テキストボックスの初期値設定
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True

            .gblnSNAME_Home_get = True

            ' Blocks here; from now on all work happens in the handlers attached above until the
            ' dialog closes.
            .ShowDialog()

            ' Mono ignores Close on a disabled form, so the host is enabled before it closes.
            Me.Enabled = True
            Call Me.Close()

        End With
    End Sub
    ''' <summary>
    ''' The first command-line argument chooses gint処理タイプ: an empty argument gives 0, otherwise Val
    ''' reads the leading number, so "3" and "3abc" give 3 and "abc" gives 0; CInt rounds a fraction
    ''' half to even, so "2.5" gives 2.
    ''' </summary>
    Private Sub subCommand_処理()

        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If

    End Sub

    ''' <summary>
    ''' The serializer is built before InitializeComponent, so it exists before Load reads the
    ''' definition file.
    ''' </summary>
    Public Sub New()
        serializer = _
            New System.Xml.Serialization.XmlSerializer(GetType(XmlData))
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' When the file exists it is deserialized and parsed; any exception from reading or from the
    ''' positional parsing (a bad number, too few fields) shows message 90, closes the reader and
    ''' calls Close. When it is missing, subXML_NoFile builds the defaults and writes them to the
    ''' same path, and they are parsed at once outside the Try, so a write or parse failure on that
    ''' path is not caught here.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        Dim objReader As StreamReader

        mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File

        If File.Exists(mstrXml画面定義_File) = True Then    'ファイル存在チェック

            objReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                mXml画面定義 = _
                    CType(serializer.Deserialize(objReader), XmlData)
                ' The reader is closed before parsing; the second Close in the Catch has no effect
                ' on a reader that is already closed.
                objReader.Close()

                Call subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                objReader.Close()
                Me.Close()
            End Try
        Else
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub
    ''' <summary>
    ''' XmlSerializer writes and reads each public field as an element named after it, so renaming a
    ''' field leaves that value empty when an older file is read. Every field is one comma-separated
    ''' record read by position; a field missing from the file stays Nothing, splitting that yields
    ''' a single empty element, and the parsers' higher indexes then fail, so the Catch in
    ''' subXml_画面定義_Read closes the form.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String
        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String


        '***** チェックボックス********************************************
        'チェック項目定義
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String

        'ラジオボタン項目定義
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String

        '帳票ヘッダー定義
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String

        Public Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Fills every field with default records and writes them to mstrXml画面定義_File. The Xml名称 record
    ''' is a column legend: position 0 is a dummy, 1 the label, 2 Flag, 3 Key, 4 and 5 the position,
    ''' 6 index, 7 tab stop, 8 home, 9 order, 10 note flag, 11 note text, 12 ToTxtFlag, 13 and 14
    ''' the initial From and To, 15 max bytes, 16 copy flag, 17 and 18 the two memo texts, the same
    ''' indexes sub各項目定義変換処理 reads.
    ''' </summary>
    Private Sub subXML_NoFile()

        '--------------
        '画面名称Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2
        '	デフォルト
        '--------------
        '画面名称"

        Me.mXml画面定義.Xml名称 = _
"Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        '--------------
        'タイトル
        '--------------
        Me.mXml画面定義.Xmlタイトル = _
"Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,仕入モニターエラー                                        ,                  ,"

        '--------------
        '店舗
        '--------------
        Me.mXml画面定義.Xml店舗 = _
"Dummy,店舗コード*:   ,0001,003,0220,0110,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"

        ' With Flag 0000 this 年月 record is parsed, but its ToTxtFlag is stored as 0 by
        ' sub各項目定義変換処理, which keeps the stored value only for Flag 1.
        Me.mXml画面定義.Xml年月 = _
"Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"

        ' The 日付 record has Flag 1 and ToTxtFlag 1, so the filter builder reads both date boxes
        ' for it (item ConKey03) and writes them to gPara基本(ConKey01).
        Me.mXml画面定義.Xml日付 = _
"Dummy,処理日*:       ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000001,範囲日付を設定してください。                                   ,                  ,"

        Me.mXml画面定義.Xml大分類 = _
"Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"

        Me.mXml画面定義.Xml分類 = _
"Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"

        ' The アイテム label sits on the 部門 record, parsed into ConKey06; parsing goes by field, so
        ' the label text and the field name need not match.
        Me.mXml画面定義.Xml部門 = _
"Dummy,アイテム*:     ,0000,006,0220,0250,0000,0000,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"

        Me.mXml画面定義.Xml仕入先 = _
"Dummy,仕入先*:     ,0001,007,0220,0210,0003,0001,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"

        Me.mXml画面定義.Xmlメーカー = _
"Dummy,ブランド*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"

        Me.mXml画面定義.Xml商品 = _
"Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"

        Me.mXml画面定義.Xml得意先 = _
"Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00000,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"

        Me.mXml画面定義.Xml担当者 = _
"Dummy,担当者*:   　,0001,011,0220,0310,0005,0001,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"

        Me.mXml画面定義.Xmlクラス = _
"Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"

        ' The note text lists the transaction codes 1, 2, 3, 11 and 12 that fncCSV_Write_Item
        ' turns into words. No text in a record may contain a comma, since a comma would shift
        ' every later field by one position.
        Me.mXml画面定義.Xml委託 = _
"Dummy,取引区分 :     ,0001,019,0220,0260,0004,0001,0999,00000,0001,1:仕入 2:返品 3:値引 11:現金仕入 12:現金返品 ,000000001,0000000000001,0000000000012,0000000002,00000000,取引区分を設定してください　０－９９。　             　　　,                  ,"

        Me.mXml画面定義.Xmlレポート = _
"Dummy,伝票番号 : ,0001,015,0220,0360,0006,0001,0999,00000,0000,伝票番号              ,000000001,000000000000 ,0000009999999,0000000008,00000000,対象伝票番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"

        Me.mXml画面定義.Xmlレジ = _
"Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00000,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

        ' The 品番 record's From is blank and its To is letters, which CLng cannot convert;
        ' sub各項目定義変換処理 stores both as strings for ConKey16 only.
        Me.mXml画面定義.Xml品番 = _
"Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00000,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"

        ' The カラー, サイズ and 季節 fields carry the labels 会社, 船名 and 部署; parsing goes by field into
        ' ConKey17 to ConKey19, not by label.
        Me.mXml画面定義.Xmlカラー = _
"Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"

        Me.mXml画面定義.Xmlサイズ = _
"Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"

        Me.mXml画面定義.Xml季節 = _
"Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00000,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"

        ' The 年月日 record (ConKey20) has Flag 1 and ToTxtFlag 1, so both its boxes feed
        ' gPara基本(ConKey25) in the filter builder.
        Me.mXml画面定義.Xml年月日 = _
"Dummy,  伝票日付*: ,0001,001,0220,0410,0007,0001,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"

        Me.mXml画面定義.Xml年月日２ = _
"Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"

        Me.mXml画面定義.Xml年月日３ = _
"Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        Me.mXml画面定義.Xml年月日４ = _
"Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        '--------------
        'チェックボックス項目Data.Xmlチェック1
        '--------------
        Me.mXml画面定義.Xmlチェック1 = _
"Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"

        '--------------
        'チェックボックス項目Data.Xmlチェック2
        '--------------
        Me.mXml画面定義.Xmlチェック2 = _
"Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        '--------------
        'ラジオボックス項目ラジオ1
        '--------------
        Me.mXml画面定義.Xmlラジオ1 = _
"　Dummy,0,縦軸項目　　,820,100,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        '--------------
        'ラジオボックス項目ラジオ2
        '--------------
        Me.mXml画面定義.Xmlラジオ2 = _
"　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"

        '--------------
        'ラジオボックス項目ラジオ3
        '--------------
        Me.mXml画面定義.Xmlラジオ3 = _
"　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        '--------------
        '帳票ヘッダー
        '--------------
        Me.mXml画面定義.Xml帳票ヘッダーA = _
"帳表  ,処理日付,伝票日付,登録時間,区分1,区分2,伝票番号,仕入先,仕入先名称,行,担当,商品コード,商品名称,品番,ｶﾗｰ,ｻｲｽﾞ,季節,ｱｲﾃﾑ,ｱｲﾃﾑ名称,数量,原単価,原価金額,売単価,売価金額,税,帳合先,帳合先名称,粗利率,運送費:,合計値引:,伝票合計:,ブランド,,,,"

        ' Header B supplies the CSV column names in fncCSV_Write_Title. The doubled quote at the
        ' end is an escaped quote character inside the literal, so the last element is a lone
        ' quote, beyond the 32 positions the header parser reads.
        Me.mXml画面定義.Xml帳票ヘッダーB = _
"ＣＳＶ,処理日付,伝票日付,登録時間,区分1,区分2,伝票番号,仕入先,仕入先名称,エラー,行,担当,メーカー,商品コード,商品名称,品番,ｶﾗｰ,ｻｲｽﾞ,季節,ｱｲﾃﾑ,ｱｲﾃﾑ名称,数量,原単価,原価金額,売単価,売価金額,粗利率,税,連番,帳合先,帳合先名称,ブランド,,,,"""

        ' Headers C and D must still split into at least 33 elements, because sub帳票ヘッダー項目定義変換処理
        ' reads positions 1 to 32.
        Me.mXml画面定義.Xml帳票ヘッダーC = _
"Dummy,合計数量,合計金額,入金１,金額１,入金２,金額２,入金３,金額３,入金４,金額４,入金５,金額５,,,,,,,,,,,,,,,,,,,,"

        Me.mXml画面定義.Xml帳票ヘッダーD = _
"Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves header slot 11 untouched in Shown and gives an empty
        ' gstrPrinterNm.
        Me.mXml画面定義.Xmlプリンター = ""

        ' False opens the file for overwrite; the INI folder under the start-up path must exist,
        ' otherwise the constructor throws and nothing in this method catches it.
        Dim objWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        '書き込みの実行
        serializer.Serialize(objWriter, Me.mXml画面定義)
        objWriter.Close()

    End Sub

    ''' <summary>
    ''' Each XmlData field goes to a fixed index constant: title to ConTitle, 店舗 to ConKey01, 年月 to
    ''' ConKey02, 日付 to ConKey03 and so on through 年月日４ to ConKey23, then check groups 1 and 2,
    ''' radio groups 1 to 3, report headers 1 to 4, the printer name and the command line. The
    ''' filter builder reads these same item indexes, so reordering here changes which definition
    ''' controls which filter.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim str各項目() As String
        gudt項目Data(ConTitle).mintHome = 14
        str各項目 = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(str各項目, ConTitle)

        str各項目 = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(str各項目, ConKey01)

        str各項目 = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(str各項目, ConKey02)
        str各項目 = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(str各項目, ConKey03)
        str各項目 = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(str各項目, ConKey04)
        str各項目 = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(str各項目, ConKey05)
        str各項目 = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(str各項目, ConKey06)
        str各項目 = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(str各項目, ConKey07)
        str各項目 = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(str各項目, ConKey08)
        str各項目 = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(str各項目, ConKey09)
        str各項目 = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(str各項目, ConKey10)
        str各項目 = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(str各項目, ConKey11)
        str各項目 = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(str各項目, ConKey12)
        str各項目 = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(str各項目, ConKey13)
        str各項目 = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(str各項目, ConKey14)
        str各項目 = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(str各項目, ConKey15)
        str各項目 = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(str各項目, ConKey16)
        str各項目 = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(str各項目, ConKey17)
        str各項目 = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(str各項目, ConKey18)
        str各項目 = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(str各項目, ConKey19)
        str各項目 = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(str各項目, ConKey20)
        '*********************************************************
        str各項目 = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(str各項目, ConKey21)

        str各項目 = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(str各項目, ConKey22)

        str各項目 = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(str各項目, ConKey23)

        'チェック項目Data.Xmlチェック
        str各項目 = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(str各項目, 1)

        str各項目 = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(str各項目, 2)

        'ラジオ項目Data.Xmlチェック
        str各項目 = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(str各項目, 1)

        'ラジオ項目Data.Xmlチェック
        str各項目 = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(str各項目, 2)

        'ラジオ項目Data.Xmlチェック
        str各項目 = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(str各項目, 3)


        '*********************************************************
        str各項目 = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(str各項目, 1)

        str各項目 = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(str各項目, 2)

        str各項目 = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(str各項目, 3)

        str各項目 = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(str各項目, 4)

        'プリンター
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'Command項目Data.Xmlチェック
        str各項目 = Split(mstrCommand, ",")
        ' Splitting gives one element per comma-separated argument: "5,A" fills command slots 1
        ' and 2 with "5" and "A"; an empty command line gives one empty element, so slot 1 becomes
        ' "" and subCommand_処理 picks type 0.
        Call subＣｏｍｍａｎｄ項目定義変換処理(str各項目)

    End Sub

    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intA As Integer)

        gudtチェックボックス項目Data(intA).mintFlag = CInt(strData(1))
        gudtチェックボックス項目Data(intA).mstrGbxNm = strData(2)
        gudtチェックボックス項目Data(intA).mintLocationX = CInt(strData(3))
        gudtチェックボックス項目Data(intA).mintLocationY = CInt(strData(4))
        gudtチェックボックス項目Data(intA).mintSizeWidth = CInt(strData(5))
        gudtチェックボックス項目Data(intA).mintSizeHeight = CInt(strData(6))

        ' CBool turns "1" into True and "0" into False; text that is neither a number nor
        ' True/False throws.
        gudtチェックボックス項目Data(intA).mblnchkNm1Flag = CBool(strData(7))
        gudtチェックボックス項目Data(intA).mintchkNm1_X = CInt(strData(8))
        gudtチェックボックス項目Data(intA).mintchkNm1_Y = CInt(strData(9))
        gudtチェックボックス項目Data(intA).mstrchkNm1 = strData(10).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm2Flag = CBool(strData(11))
        gudtチェックボックス項目Data(intA).mintchkNm2_X = CInt(strData(12))
        gudtチェックボックス項目Data(intA).mintchkNm2_Y = CInt(strData(13))
        gudtチェックボックス項目Data(intA).mstrchkNm2 = strData(14).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm3Flag = CBool(strData(15))
        gudtチェックボックス項目Data(intA).mintchkNm3_X = CInt(strData(16))
        gudtチェックボックス項目Data(intA).mintchkNm3_Y = CInt(strData(17))
        gudtチェックボックス項目Data(intA).mstrchkNm3 = strData(18).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm4Flag = CBool(strData(19))
        gudtチェックボックス項目Data(intA).mintchkNm4_X = CInt(strData(20))
        gudtチェックボックス項目Data(intA).mintchkNm4_Y = CInt(strData(21))
        gudtチェックボックス項目Data(intA).mstrchkNm4 = strData(22).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm5Flag = CBool(strData(23))
        gudtチェックボックス項目Data(intA).mintchkNm5_X = CInt(strData(24))
        gudtチェックボックス項目Data(intA).mintchkNm5_Y = CInt(strData(25))
        gudtチェックボックス項目Data(intA).mstrchkNm5 = strData(26).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm6Flag = CBool(strData(27))
        gudtチェックボックス項目Data(intA).mintchkNm6_X = CInt(strData(28))
        gudtチェックボックス項目Data(intA).mintchkNm6_Y = CInt(strData(29))
        gudtチェックボックス項目Data(intA).mstrchkNm6 = strData(30).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm7Flag = CBool(strData(31))
        gudtチェックボックス項目Data(intA).mintchkNm7_X = CInt(strData(32))
        gudtチェックボックス項目Data(intA).mintchkNm7_Y = CInt(strData(33))
        gudtチェックボックス項目Data(intA).mstrchkNm7 = strData(34).Trim

        gudtチェックボックス項目Data(intA).mblnchkNm8Flag = CBool(strData(35))
        gudtチェックボックス項目Data(intA).mintchkNm8_X = CInt(strData(36))
        gudtチェックボックス項目Data(intA).mintchkNm8_Y = CInt(strData(37))
        gudtチェックボックス項目Data(intA).mstrchkNm8 = strData(38).Trim

    End Sub
    ''' <summary>
    ''' Uses the same 39-element layout as the check-box records. The full-width space in front of
    ''' "Dummy" in the default radio records does no harm because position 0 is never read.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intA As Integer)

        gudtラジオボックス項目Data(intA).mintFlag = CInt(strData(1))
        gudtラジオボックス項目Data(intA).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(intA).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(intA).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(intA).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(intA).mintSizeHeight = CInt(strData(6))

        gudtラジオボックス項目Data(intA).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(intA).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(intA).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(intA).mstrchkNm1 = strData(10).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intA).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(intA).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(intA).mstrchkNm2 = strData(14).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intA).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(intA).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(intA).mstrchkNm3 = strData(18).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intA).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(intA).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(intA).mstrchkNm4 = strData(22).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intA).mintchkNm5_X = CInt(strData(24))
        gudtラジオボックス項目Data(intA).mintchkNm5_Y = CInt(strData(25))
        gudtラジオボックス項目Data(intA).mstrchkNm5 = strData(26).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(intA).mintchkNm6_X = CInt(strData(28))
        gudtラジオボックス項目Data(intA).mintchkNm6_Y = CInt(strData(29))
        gudtラジオボックス項目Data(intA).mstrchkNm6 = strData(30).Trim


        gudtラジオボックス項目Data(intA).mblnchkNm7Flag = CBool(strData(31))
        gudtラジオボックス項目Data(intA).mintchkNm7_X = CInt(strData(32))
        gudtラジオボックス項目Data(intA).mintchkNm7_Y = CInt(strData(33))
        gudtラジオボックス項目Data(intA).mstrchkNm7 = strData(34).Trim

        gudtラジオボックス項目Data(intA).mblnchkNm8Flag = CBool(strData(35))
        gudtラジオボックス項目Data(intA).mintchkNm8_X = CInt(strData(36))
        gudtラジオボックス項目Data(intA).mintchkNm8_Y = CInt(strData(37))
        gudtラジオボックス項目Data(intA).mstrchkNm8 = strData(38).Trim

    End Sub

    ''' <summary>
    ''' Copies one 19-field item record into gudt項目Data(intA); text fields are copied untrimmed and
    ''' numbers go through CInt or CLng, so "0220" gives 220 and "0000000099999" gives 99999. For
    ''' the default 店舗 record this yields Flag 1, Key 3, position 220,110, ToTxtFlag 1, range 0 to
    ''' 99999 and 5 max bytes.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intA As Integer)

        gudt項目Data(intA).mstrName = strData(1)
        gudt項目Data(intA).mintFlag = CInt(strData(2))
        gudt項目Data(intA).mintKey = CInt(strData(3))
        gudt項目Data(intA).mintPosX = CInt(strData(4))
        gudt項目Data(intA).mintPosY = CInt(strData(5))
        gudt項目Data(intA).mintIndex = CInt(strData(6))
        gudt項目Data(intA).mintTabStop = CInt(strData(7))
        gudt項目Data(intA).mintHome = CInt(strData(8))
        gudt項目Data(intA).mintOrder = CInt(strData(9))
        gudt項目Data(intA).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intA).mstrNoteContents = strData(11)

        ' ToTxtFlag is kept only for Flag 1; any other Flag, including 10 or 11 that switch the
        ' filter builder to selection lists, stores 0.
        If gudt項目Data(intA).mintFlag = 1 Then
            gudt項目Data(intA).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intA).mintToTxtFlag = 0
        End If

        ' Only ConKey16 keeps text bounds, trimming the To value; every other item must carry
        ' numeric From and To or CLng throws.
        If intA = ConKey16 Then
            gudt項目Data(intA).mstrInitFrom = strData(13)
            gudt項目Data(intA).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(intA).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intA).mlngInitTo = CLng(strData(14))
        End If

        gudt項目Data(intA).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intA).mintCopyFlag = CInt(strData(16))

        gudt項目Data(intA).mstrMemo1 = strData(17)
        gudt項目Data(intA).mstrMemo2 = strData(18)

    End Sub

    '    Command項目
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        ' Fills command slots 1 to 5 from elements 0 to 4; a sixth or later argument is ignored,
        ' and slots past the last argument keep their earlier contents.
        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI

                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)

            End Select

        Next

    End Sub
    ''' <summary>
    ''' Copies positions 1 to 32 of a header record into one gudt帳票ヘッダー項目Data slot, untrimmed;
    ''' position 0 is the record's own label and is not stored.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intA As Integer)

        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm10 = strData(10)

        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm20 = strData(20)

        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm30 = strData(30)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm31 = strData(31)
        gudt帳票ヘッダー項目Data(intA).mstrHeaderNm32 = strData(32)

    End Sub

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

    End Sub

    ''' <summary>
    ''' Both date boxes are set to today as "yyyy/MM/dd", which the filter builder later turns into
    ''' an eight-digit number by removing the slashes, and focus goes to the store From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲

            .txt日付From.Text = Format(Now, "yyyy/MM/dd")
            .txt日付To.Text = Format(Now, "yyyy/MM/dd")

            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

            .txt店舗From.Focus()

        End With

    End Sub
    ''' <summary>
    ''' Focus follows the processing store: with 99999, focus goes to the store box when the store
    ''' item has Flag 1 and to the 年月日 box otherwise; with any fixed store it goes to the date box.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(ConKey01).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                End If
            Else
                .txt日付From.Focus()
            End If

        End With

    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case ConKey01

            End Select
        End With


    End Sub
    ''' <summary>
    ''' Exits when the print-range form reference has already been dropped in FormClosed.
    ''' mblnChk_Cancel is cleared after every call, so a cancel set on the form suppresses the check
    ''' for one lost-focus event only.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        If gFrmプリント範囲 Is Nothing Then
            Exit Sub
        End If

        With gFrmプリント範囲
            If .mblnChk_Cancel = False Then
                Select Case e
                End Select
            End If
            .mblnChk_Cancel = False
        End With


    End Sub
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2
                Case 3
                Case 4
                Case 5

            End Select
        End With


    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2
                Case 3
                Case 4
                Case 5

            End Select
        End With


    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2
                Case 3
                Case 4
                Case 5

            End Select
        End With


    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2
                Case 3
                Case 4
                Case 5

            End Select
        End With


    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2
                Case 3
                Case 4
                Case 5

            End Select
        End With


    End Sub
    ''' <summary>
    ''' Ignores a Got for the same key index as the previous one, so focus returning to one field is
    ''' handled once.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        If mintBakGot_e = e Then
            Exit Sub
        Else
            mintBakGot_e = e
        End If

        With gFrmプリント範囲
            Select Case e
                Case ConKey01

            End Select
        End With


    End Sub

    ''' <summary>
    ''' Shows message 26, prepares title, folder, file name and filter, and lets pfcCSV_Write_Main
    ''' settle the output file; only status 0 goes on to write the header lines and the rows, while
    ''' each other status just shows its own message (21, 22 or 20). The folder is the last used one
    ''' when gintIniCSV_WRITE_Last is 1 and the configured default otherwise; the suggested name is
    ''' the title without spaces, "_", gstrPGMID and ".csv".
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim strFileName As String
        Dim intReturn As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＣＳＶ書出し"
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()
        strFileName = gobjCommDB.mstrCSV_Write_File_Name
        intReturn = gobjCommDB.mintCSV_Write_Status
        If intReturn = 0 Then
            With gobjCommDB
                If .FncGET_MSG(26, 26) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            If fncCSV_Write_Head() = True Then
                If fncCSV_Write_Item() = True Then
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) = True Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    ' Updated only after the header and every row were written, so a failed export
                    ' keeps the previous last folder that FormClosed saves.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        ElseIf intReturn = 1 Then
            '書出キャンセル
            With gobjCommDB
                If .FncGET_MSG(21, 21) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intReturn = 2 Then
            'ファイル書出中
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else
            'ファイル書出不能
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If

    End Sub

    ''' <summary>
    ''' Writes the first line, the title without spaces plus gstrPGMID in brackets and a line break,
    ''' passing False as the second argument where every later write passes True, and then writes
    ''' the column row. Either failure returns False so no rows are written; message 20 is shown
    ''' here only for the first line, the column row shows its own.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strWork As String
        strWork = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "(" + gstrPGMID + ")" + vbNewLine
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strWork) = True Then
            If fncCSV_Write_Title() = True Then
                Return True
            Else
                Return False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    ''' <summary>
    ''' The column row starts with 店舗コード and 店舗名称 and then takes header B in the order
    ''' fncCSV_Write_Item writes values: positions 1 to 11, then 13 and 14 for product code and
    ''' name, then brand and brand name, 15 to 28, and 29 and 30 only when gintIniCYOUAI is 1.
    ''' Position 12 is not used. Changing the order here without the row builder shifts every later
    ''' column.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strWork As String

        '項目行名称

        strWork = "店舗コード" + "," + "店舗名称" + ","

        With gudt帳票ヘッダー項目Data(2)

            strWork = strWork + .mstrHeaderNm1 + ","
            strWork = strWork + .mstrHeaderNm2 + ","
            strWork = strWork + .mstrHeaderNm3 + ","
            strWork = strWork + .mstrHeaderNm4 + ","
            strWork = strWork + .mstrHeaderNm5 + ","
            strWork = strWork + .mstrHeaderNm6 + ","
            strWork = strWork + .mstrHeaderNm7 + ","
            strWork = strWork + .mstrHeaderNm8 + ","
            strWork = strWork + .mstrHeaderNm9 + ","
            strWork = strWork + .mstrHeaderNm10 + ","

            strWork = strWork + .mstrHeaderNm11 + ","
            strWork = strWork + .mstrHeaderNm13 + ","
            strWork = strWork + .mstrHeaderNm14 + ","

            ' In VB comparing a string with Nothing also matches an empty string, so an empty or
            ' missing position 31 falls back to "ブランド" and "ブランド名称"; otherwise the second column
            ' is position 31 plus "名称".
            If .mstrHeaderNm31 = Nothing Then
                strWork += "ブランド" + ","
                strWork += "ブランド名称" + ","
            Else
                strWork = strWork + .mstrHeaderNm31 + ","
                strWork = strWork + .mstrHeaderNm31 + "名称" + ","
            End If

            strWork = strWork + .mstrHeaderNm15 + ","
            strWork = strWork + .mstrHeaderNm16 + ","
            strWork = strWork + .mstrHeaderNm17 + ","
            strWork = strWork + .mstrHeaderNm18 + ","
            strWork = strWork + .mstrHeaderNm19 + ","
            strWork = strWork + .mstrHeaderNm20 + ","

            strWork = strWork + .mstrHeaderNm21 + ","
            strWork = strWork + .mstrHeaderNm22 + ","
            strWork = strWork + .mstrHeaderNm23 + ","
            strWork = strWork + .mstrHeaderNm24 + ","
            strWork = strWork + .mstrHeaderNm25 + ","
            strWork = strWork + .mstrHeaderNm26 + ","
            strWork = strWork + .mstrHeaderNm27 + ","
            strWork = strWork + .mstrHeaderNm28 + ","
            ' The same gintIniCYOUAI test in fncCSV_Write_Item adds the two matching values,
            ' keeping header and rows the same width.
            If gintIniCYOUAI = 1 Then
                strWork = strWork + .mstrHeaderNm29 + ","
                strWork = strWork + .mstrHeaderNm30 + ","
            End If
        End With


        ' Written with True like the rows; on failure message 20 is shown and False stops the
        ' export before any row.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) = True Then
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks gDBTableM, already reduced by Fncデータ取得実行, building one line per row and advancing the
    ''' progress bar with the row count as its maximum. Returns False at the first failed write,
    ''' leaving earlier lines written, and True otherwise, including when there are no rows. A
    ''' DBNull in any column passed to CInt, CLng or CDec throws, while columns written with
    ''' ToString give an empty field.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim blnSub As Boolean
        Dim intCoRecord As Integer
        Dim strWork As String

        Dim strKubn As String = ""
        Dim strItak As String = ""
        Dim strTax As String = ""
        Dim decUKINN, decKINN As Decimal


        intCoRecord = 0
        gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gDBTableM.Rows.Count
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intCoRecord

        fncCSV_Write_Item = True


        For Each myRow As DataRow In gDBTableM.Rows
            intCoRecord = intCoRecord + 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intCoRecord

            gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            strWork = ""
            strKubn = ""
            strItak = ""
            strTax = ""

            strWork = strWork + myRow("TENPO").ToString + ","
            strWork = strWork + FncTenpo_Nm_Get(CInt(myRow("TENPO"))) + ","


            strWork = strWork + myRow("S_DATE").ToString + ","
            strWork = strWork + myRow("DDATE").ToString + ","
            strWork = strWork + myRow("KOSTIME").ToString + ","

            ' Codes 1, 2, 3, 11 and 12 match the note on the 取引区分 item; any other code writes an
            ' empty field but still its comma, so the columns stay aligned.
            Select Case CInt(myRow("KUBN"))
                Case 1
                    strKubn = "仕入"
                Case 2
                    strKubn = "返品"
                Case 3
                    strKubn = "値引"
                Case 11
                    strKubn = "現金仕入"
                Case 12
                    strKubn = "現金返品"
                Case Else
                    strKubn = ""
            End Select

            strWork = strWork + strKubn + ","

            ' ITAK 1 writes 委託 and any other value an empty field.
            If CInt(myRow("ITAK")) = 1 Then
                strItak = "委託"
            Else
                strItak = ""
            End If

            strWork = strWork + strItak + ","

            strWork = strWork + myRow("DENP").ToString + ","
            strWork = strWork + myRow("SIIRE").ToString + ","
            strWork = strWork + fncSIIRE_Nm_Get(CInt(myRow("SIIRE"))) + ","

            ' After the filter in Fncデータ取得実行 the rows hold DELDATE 99999999, so this column shows
            ' エラー for them; a DELDATE of 0 writes an empty field.
            If CInt(myRow("DELDATE")) = 0 Then
                strWork += ","
            Else
                strWork += "エラー" + ","
            End If

            strWork = strWork + myRow("GYO").ToString + ","

            strWork = strWork + myRow("TANTO").ToString + ","

            strWork = strWork + myRow("JAN").ToString + ","
            ' ReDim clears slot 0 so nothing from the previous row's product remains; company,
            ' store and JAN form the key, and a lookup miss puts the text of message 87 in the
            ' name column.
            ReDim gobjSyohn.mudtSYOHN(0)
            With gobjSyohn
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = CInt(myRow("TENPO"))
                .mudtSYOHN(0).mlngCD = CLng(myRow("JAN"))
                blnSub = gobjSyohn.fnc商品_get()
                If blnSub = True Then
                    strWork = strWork + .mudtSYOHN(0).mstrNM + ","
                Else
                    With gobjCommDB
                        If .FncGET_MSG(87, 87) Then
                            strWork = strWork + .mstrMsg_1 + ","
                        End If
                    End With
                End If
            End With

            ' "#0" writes a zero maker as "0" rather than an empty string.
            strWork = strWork + Format(CInt(myRow("MAKER")), "#0") + ","
            strWork = strWork + fncMAKER_Nm_Get(CInt(myRow("MAKER"))) + ","

            strWork = strWork + myRow("HINBAN").ToString + ","

            ' With gintColor_Select 0 the colour name comes from gfncその他名取得 with code 8 and the
            ' row's COLONO; otherwise the COLOR column is written as stored. Size follows the same
            ' rule with code 6 and SIZENO or SSIZE.
            If gintColor_Select = 0 Then
                strWork = strWork + gfncその他名取得(8, CLng(myRow("COLONO"))) + ","
            Else
                strWork = strWork + CStr(myRow("COLOR")) + ","
            End If


            If gintSize_Select = 0 Then
                strWork = strWork + gfncその他名取得(6, CLng(myRow("SIZENO"))) + ","
            Else
                strWork = strWork + CStr(myRow("SSIZE")) + ","
            End If

            strWork = strWork + gfncその他名取得(3, CLng(myRow("KISETU"))) + ","
            strWork = strWork + myRow("BUMON").ToString + ","
            strWork = strWork + fncBUMON_Nm_Get(CInt(myRow("BUMON"))) + ","
            strWork = strWork + myRow("KOSU").ToString + ","

            ' 下代表示
            If gintIni下代表示 = 0 Then
                ' With 下代表示 0 the two cost columns are written empty, so the line keeps the same
                ' column count as the header row.
                strWork += ",,"
            Else
                strWork = strWork + myRow("DKINN").ToString + ","
                strWork = strWork + myRow("DKEIN").ToString + ","
            End If

            strWork = strWork + myRow("UKINN").ToString + ","
            strWork = strWork + myRow("UKEIN").ToString + ","


            ' Margin rate is (UKINN − DKINN) / UKINN × 100, printed with two decimals. For
            ' example, UKINN 1000 and DKINN 700 give 300 / 1000 × 100 = "30.00".
            decKINN = CDec(myRow("UKINN")) - CDec(myRow("DKINN"))
            decUKINN = CDec(myRow("UKINN"))
            ' The sale amount must be positive and the difference non-negative: UKINN 1000 with
            ' DKINN 1200 gives −200 and writes "??????", and so does any row with UKINN 0, which
            ' also avoids a division by zero.
            If 0 < decUKINN And 0 <= decKINN Then
                strWork = strWork + Format(decKINN / decUKINN * 100, "###0.00") + ","
            Else
                strWork = strWork + "??????,"
            End If



            ' Tax class 0, 1 and 2 map to 外, 内 and 非; any other value keeps the empty string reset
            ' at the top of the loop.
            If CInt(myRow("TAXKUBN")) = 0 Then
                strTax = "外"
            ElseIf CInt(myRow("TAXKUBN")) = 1 Then
                strTax = "内"
            ElseIf CInt(myRow("TAXKUBN")) = 2 Then
                strTax = "非"
            End If

            strWork = strWork + strTax + ","

            strWork = strWork + myRow("SEQ").ToString + ","

            If gintIniCYOUAI = 1 Then
                strWork = strWork + Format(myRow("CYOUAI"), "#0") + ","
                strWork = strWork + fncSIIRE_Nm_Get(CInt(myRow("CYOUAI"))) + ","
            End If


            ' The row line is passed with True, like every line after the first.
            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strWork) = True Then

            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                Return False
            End If
        Next


    End Function

    ''' <summary>
    ''' Writes one line with the True flag, shows message 20 when the write fails, and returns the
    ''' outcome.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean

        Dim blnReturn As Boolean

        blnReturn = True
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnReturn = False
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' e is the function-key number from the dialog. Before any key the progress bar is reset to
    ''' maximum 20 and position 0 and the message line cleared. Keys 5, 6, 7 and 8 first run
    ''' fnc実行条件チェック and Fncデータ取得実行, and output happens only when both succeed; a key number without
    ''' a case, such as 3 or 13, does nothing further.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        Dim frmPrint As New mFrmRptPrint
        Dim frm条件設定 As FrmSK0305_設定
        Dim intReturn As Integer

        '####有効な時に以下を記述########################################################
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0

            .CntFP.cntsubFP_Disp(6)  'プログレスバーの更新

            .CntFP.mcntFPstrMsg = ""  ' メッセージクリア
            .CntFP.cntsubFP_Disp(5)
            Select Case e
                ' Shows the settings dialog modally and redraws the footer afterwards; no data is
                ' fetched.
                Case 17
                    frm条件設定 = New FrmSK0305_設定
                    frm条件設定.ShowDialog()
                    frm条件設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)
                ' The operator held by the dialog is copied to glngIni担当者 so FormClosed writes it
                ' back, and then both the dialog and the host close.
                Case 1
                    '表示終了
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                Case 5
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() Then
                            gintPrintType = 1 'プレビュー
                            frmPrint.ShowDialog()
                            frmPrint.Dispose()
                        End If
                    End If
                ' Messages 24 and 25 bracket the print; Refresh paints message 24 before the print
                ' form takes over.
                Case 6
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 2 '即印刷

                            With gobjCommDB
                                If .FncGET_MSG(24, 24) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()
                            frmPrint.ShowDialog()

                            frmPrint.Dispose()
                            With gobjCommDB
                                If .FncGET_MSG(25, 25) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                ' The PDF file is chosen first by subPDFFile_Out, and printing with type 3 runs
                ' only when that returns 0; a failed data fetch clears the message line instead.
                Case 7

                    If fnc実行条件チェック() = True Then

                        If Fncデータ取得実行() = True Then

                            With gobjCommDB
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            intReturn = subPDFFile_Out()

                            If intReturn = 0 Then
                                gintPrintType = 3 'PDF
                                frmPrint.ShowDialog()
                                frmPrint.Dispose()
                            End If

                        Else
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If

                    End If


                ' The CSV path shows its own success and failure messages inside subＣＳＶ書出処理.
                Case 8
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() Then
                            Call subＣＳＶ書出処理()
                        End If
                    End If
            End Select
        End With

    End Sub
    ''' <summary>
    ''' Only the dialog's mblnERR_On flag is checked: when set, message 17 goes to the footer and
    ''' False is returned, so no fetch starts.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim blnReturn As Boolean
        blnReturn = True

        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) = True Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnReturn = False
                Return blnReturn
            End If
        End With
        Return blnReturn
    End Function
    ''' <summary>
    ''' Turns the dialog's text boxes into filters on gFrmモニター明細.gPara基本. For each enabled
    ''' condition, a range from 0 up to its maximum, such as 0 to 9999 for 部門, adds no filter; any
    ''' other range sets blnWhereFlag with From and To, and when ToTxtFlag is not 1 the From value
    ''' serves as both bounds. So 部門 "5" to "20" gives 5..20, and with ToTxtFlag 0 "5" gives 5..5.
    ''' Flag 10 or 11 uses the selection form's code list instead. Empty or non-numeric box text
    ''' makes CLng throw.
    ''' </summary>
    Private Sub subモニター明細_共通項目作成()

        Dim lngFrom As Long
        Dim lngTo As Long

        With gFrmモニター明細

            '5)   店舗の範囲
            If gudt項目Data(ConKey01).mintFlag <> 0 Then
                ' With gintIni処理店舗 99999 the store boxes or store list decide; any other value
                ' pins the filter to that single store and ignores the store boxes.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(ConKey01).mintFlag = 10 Or gudt項目Data(ConKey01).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()
                    Else
                        ' Only the store condition sets blnWhereFlag False explicitly for the full
                        ' range 0 to 99999; the other conditions just skip the assignment.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(ConKey03).blnWhereFlag = False
                        Else
                            .gPara基本(ConKey03).blnWhereFlag = True
                            .gPara基本(ConKey03).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(ConKey03).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    .gPara基本(ConKey03).blnWhereFlag = True
                    .gPara基本(ConKey03).lngFrom = gintIni処理店舗
                    .gPara基本(ConKey03).lngTo = gintIni処理店舗
                End If
            End If

            '31)   売上伝票日付の範囲
            lngFrom = CLng(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            ' Removing the slashes turns "yyyy/MM/dd" into an eight-digit yyyyMMdd number. The To
            ' box is read only when ToTxtFlag is 1; a one-value date uses From for both bounds.
            If gudt項目Data(ConKey03).mintToTxtFlag = 1 Then
                lngTo = CLng(Replace(gFrmプリント範囲.txt日付To.Text, "/", ""))
            End If
            If gudt項目Data(ConKey03).mintFlag = 1 Then
                ' A From of 0 with a To of 99999999 or more counts as all dates and adds no
                ' filter.
                If lngFrom = 0 And lngTo >= 99999999 Then
                Else
                    .gPara基本(ConKey01).blnWhereFlag = True
                    If gudt項目Data(ConKey03).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey01).lngFrom = lngFrom
                        .gPara基本(ConKey01).lngTo = lngTo
                    Else
                        .gPara基本(ConKey01).lngFrom = lngFrom
                        .gPara基本(ConKey01).lngTo = lngFrom
                    End If
                End If
            End If

            '33)   大分類の範囲
            If gudt項目Data(ConKey04).mintFlag = 1 Then
                ' Item index and parameter index differ for several conditions: 店舗 goes to
                ' gPara基本(ConKey03), 日付 to ConKey01, クラス to ConKey09, 商品 to ConKey10, 得意先 to
                ' ConKey12, 委託 to ConKey18, レポート to ConKey20 and 年月日 to ConKey25, so both sides
                ' must change together.
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(ConKey04).blnWhereFlag = True
                    If gudt項目Data(ConKey04).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey04).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(ConKey04).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(ConKey04).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(ConKey04).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)
                    End If
                End If
            End If

            '35)   分類の範囲
            If gudt項目Data(ConKey05).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(ConKey05).blnWhereFlag = True
                    If gudt項目Data(ConKey05).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey05).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(ConKey05).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(ConKey05).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(ConKey05).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            '37)   部門の範囲
            If gudt項目Data(ConKey06).mintFlag <> 0 Then
                ' Flags 10 and 11 hand the 部門 filter to sub部門_範囲_To_集計; 店舗, 仕入先 and メーカー follow
                ' the same pattern with their own list builders.
                If gudt項目Data(ConKey06).mintFlag = 10 Or gudt項目Data(ConKey06).mintFlag = 11 Then
                    Call sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(ConKey06).blnWhereFlag = True
                        If gudt項目Data(ConKey06).mintToTxtFlag = 1 Then
                            .gPara基本(ConKey06).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(ConKey06).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(ConKey06).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(ConKey06).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            '39)   仕入先の範囲
            If gudt項目Data(ConKey07).mintFlag <> 0 Then
                If gudt項目Data(ConKey07).mintFlag = 10 Or gudt項目Data(ConKey07).mintFlag = 11 Then
                    Call sub仕入先_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(ConKey07).blnWhereFlag = True
                        If gudt項目Data(ConKey07).mintToTxtFlag = 1 Then
                            .gPara基本(ConKey07).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(ConKey07).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(ConKey07).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(ConKey07).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            '41)   メーカーの範囲
            If gudt項目Data(ConKey08).mintFlag <> 0 Then
                If gudt項目Data(ConKey08).mintFlag = 10 Or gudt項目Data(ConKey08).mintFlag = 11 Then
                    Call subメーカー_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(ConKey08).blnWhereFlag = True
                        If gudt項目Data(ConKey08).mintToTxtFlag = 1 Then
                            .gPara基本(ConKey08).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(ConKey08).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(ConKey08).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(ConKey08).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If

            'クラス
            If gudt項目Data(ConKey12).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    .gPara基本(ConKey09).blnWhereFlag = True
                    If gudt項目Data(ConKey12).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey09).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(ConKey09).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(ConKey09).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(ConKey09).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If
                End If
            End If

            '43)   商品の範囲
            If gudt項目Data(ConKey09).mintFlag <> 0 Then
                ' The open range for 商品 reaches thirteen nines, matching the item's 13-digit
                ' bounds; a Long holds that value without overflow.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(ConKey10).blnWhereFlag = True
                    If gudt項目Data(ConKey09).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(ConKey10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(ConKey10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(ConKey10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If
                End If
            End If

            '要素データの設定：条件項目（担当者）
            If gudt項目Data(ConKey11).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(ConKey11).blnWhereFlag = True
                    If gudt項目Data(ConKey11).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(ConKey11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(ConKey11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(ConKey11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If
                End If
            End If

            '45)   得意先の範囲
            If gudt項目Data(ConKey10).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then

                Else
                    .gPara基本(ConKey12).blnWhereFlag = True
                    If gudt項目Data(ConKey10).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(ConKey12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(ConKey12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(ConKey12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If
                End If
            End If

            '委託
            If gudt項目Data(ConKey13).mintFlag = 1 Then
                ' For 委託 only a To of exactly 999999999 counts as the open range; any other To,
                ' higher or lower, sets the filter.
                If CLng(gFrmプリント範囲.txt委託From.Text) = 0 And CLng(gFrmプリント範囲.txt委託To.Text) = 999999999 Then
                Else
                    .gPara基本(ConKey18).blnWhereFlag = True
                    If gudt項目Data(ConKey13).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey18).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(ConKey18).lngTo = CLng(gFrmプリント範囲.txt委託To.Text)
                    Else
                        .gPara基本(ConKey18).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(ConKey18).lngTo = CLng(gFrmプリント範囲.txt委託From.Text)
                    End If
                End If
            End If

            '49)  レポートの範囲
            If gudt項目Data(ConKey14).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999999 Then

                Else
                    .gPara基本(ConKey20).blnWhereFlag = True
                    If gudt項目Data(ConKey14).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey20).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(ConKey20).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(ConKey20).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(ConKey20).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                    End If
                End If
            End If


            ' Same slash removal as for the date above; these 年月日 bounds (item ConKey20) feed
            ' gPara基本(ConKey25).
            lngFrom = CLng(Replace(gFrmプリント範囲.txt年月日From.Text, "/", ""))
            If gudt項目Data(ConKey20).mintToTxtFlag = 1 Then
                lngTo = CLng(Replace(gFrmプリント範囲.txt年月日To.Text, "/", ""))
            End If

            '要素データの設定：年月日
            If gudt項目Data(ConKey20).mintFlag = 1 Then
                If lngFrom = 0 And lngTo >= 99999999 Then
                Else
                    .gPara基本(ConKey25).blnWhereFlag = True
                    If gudt項目Data(ConKey20).mintToTxtFlag = 1 Then
                        .gPara基本(ConKey25).lngFrom = lngFrom
                        .gPara基本(ConKey25).lngTo = lngTo
                    Else
                        .gPara基本(ConKey25).lngFrom = lngFrom
                        .gPara基本(ConKey25).lngTo = lngFrom
                    End If
                End If
            End If

        End With


    End Sub

    ''' <summary>
    ''' Collects the codes of the stores ticked in the store selection form. ReDim to −1 makes an
    ''' empty array and each ticked entry grows it by one with ReDim Preserve, so ticks T, F, T on
    ''' codes 10, 20, 30 give {10, 30} and a count of 2. The filter flag and the free-selection flag
    ''' are set even when nothing is ticked, leaving an empty list.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim intMX As Integer     '配列の設定数
        Dim intA As Integer     'インデックス 1
        Dim intB As Integer     'インデックス 2

        intMX = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrmモニター明細

            intB = -1

            .gPara基本(ConKey03).blnWhereFlag = True

            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0

            .mblnTenpoFree = True
            For intA = 0 To intMX - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intA).blnTSEL = True Then
                    intB = intB + 1
                    .mintTENPO_Free_MAX = intB + 1
                    ReDim Preserve .mudtTENPO_SET(intB)
                    .mudtTENPO_SET(intB) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intA).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Same list building for 部門 from the 部門 selection form, into mudtBUMON_SET with its count in
    ''' mintBUMON_Free_MAX.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()
        ''データセット設定
        Dim intMX As Integer     '配列の設定数
        Dim intA As Integer     'インデックス 1
        Dim intB As Integer     'インデックス 2

        intMX = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrmモニター明細
            intB = -1

            .gPara基本(ConKey06).blnWhereFlag = True
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0

            .mblnBumonFree = True
            For intA = 0 To intMX - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intA).blnBSEL = True Then
                    intB = intB + 1
                    .mintBUMON_Free_MAX = intB + 1
                    ReDim Preserve .mudtBUMON_SET(intB)
                    .mudtBUMON_SET(intB) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intA).intCd
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Same list building for 仕入先, into mudtSIIRE_SET with its count in mintSIIRE_Free_MAX.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()

        ''データセット設定
        Dim intMX As Integer     '配列の設定数
        Dim intA As Integer     'インデックス 1
        Dim intB As Integer     'インデックス 2

        intMX = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrmモニター明細

            intB = -1

            .gPara基本(ConKey07).blnWhereFlag = True
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True
            For intA = 0 To intMX - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intA).blnSEL = True Then
                    intB = intB + 1
                    .mintSIIRE_Free_MAX = intB + 1
                    ReDim Preserve .mudtSIIRE_SET(intB)
                    .mudtSIIRE_SET(intB) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(intA).intCd
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Same list building for メーカー, into mudtMAKER_SET with its count in mintMAKER_Free_MAX.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()
        ''データセット設定
        Dim intMX As Integer     '配列の設定数
        Dim intA As Integer     'インデックス 1
        Dim intB As Integer     'インデックス 2

        intMX = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrmモニター明細
            intB = -1
            .gPara基本(ConKey08).blnWhereFlag = True
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0

            .mblnMakerFree = True
            For intA = 0 To intMX - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intA).blnSEL = True Then
                    intB = intB + 1
                    .mintMAKER_Free_MAX = intB + 1
                    ReDim Preserve .mudtMAKER_SET(intB)
                    .mudtMAKER_SET(intB) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(intA).intCd
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Same list building for 季節, except that the filter flag is set on gPara基本(29) by number
    ''' rather than through a key constant.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()


        ''データセット設定
        Dim intMX As Integer     '配列の設定数
        Dim intA As Integer     'インデックス 1
        Dim intB As Integer     'インデックス 2

        intMX = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrmモニター明細
            intB = -1
            .gPara基本(29).blnWhereFlag = True
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0

            .mblnKisetuFree = True
            For intA = 0 To intMX - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intA).blnSEL = True Then
                    intB = intB + 1
                    .mintKISETU_Free_MAX = intB + 1
                    ReDim Preserve .mudtKISETU_SET(intB)
                    .mudtKISETU_SET(intB) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(intA).intCd
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Same dialog mechanism as the CSV export, with title, name and filter set for PDF and the
    ''' folder always taken from gstrIniPDF_PATH, with no last-folder option. Status 0 shows message
    ''' 29, statuses 1 and 2 show 22 and 23, one higher than the CSV export uses, and anything else
    ''' 20. The caller prints to PDF only when the returned status is 0.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        Dim strFileName As String
        Dim intReturn As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") + "_" + gstrPGMID + ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"

        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()

        strFileName = gobjCommDB.mstrCSV_Write_File_Name
        intReturn = gobjCommDB.mintCSV_Write_Status
        If intReturn = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intReturn = 1 Then
            '書出キャンセル
            With gobjCommDB
                If .FncGET_MSG(22, 22) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intReturn = 2 Then
            'ファイル書出中
            With gobjCommDB
                If .FncGET_MSG(23, 23) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        Else
            'ファイル書出不能
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End If


        Return intReturn
    End Function
    ''' <summary>
    ''' Resets the detail form's parameters, sets the table, output switches and the sort order
    ''' (store, date, 委託, supplier, report, through their gPara基本 indexes), builds the range
    ''' filters, switches on the master and work-table slots to fetch, and shows the detail form
    ''' modally. Afterwards its output tables are taken over, the M table is reduced to DELDATE
    ''' 99999999 rows, and the counters are stored; False follows the no-data message when no M rows
    ''' remain.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean
        Dim blnReturn As Boolean
        Dim intA As Integer

        blnReturn = True

        Dim myRow As DataRow


        With gFrmモニター明細
            ' subPara_new comes first: the filter builder below writes only the conditions that
            ' apply and leaves every other slot as it is.
            .subPara_new()
            .gintBaraType = 0

            '################################################################
            'テーブルの条件設定
            '################################################################
            .gintTABLE = 36
            .gblnGeT明細 = True
            .gblnGet合計 = True
            .gblnFrmDisp = True
            .gblnSIIRE_ERR = True

            '################################################################
            'ソートの条件設定条件設定
            '################################################################
            .gblnSort = False
            .gPara基本(ConKey03).intOrderBy = 1
            .gPara基本(ConKey01).intOrderBy = 2
            .gPara基本(ConKey18).intOrderBy = 3
            .gPara基本(ConKey07).intOrderBy = 4
            .gPara基本(ConKey20).intOrderBy = 5

            '項目条件設定処理
            Call subモニター明細_共通項目作成()

            '################################################################
            'マスタ関連の取得条件設定
            '################################################################
            .gPara取得M(2).blnGetFlag = True
            ' Only the listed gPara取得M and gPara取得T slots are switched on; all others stay as
            ' subPara_new left them.
            .gPara取得M(3).blnGetFlag = True
            .gPara取得M(4).blnGetFlag = True
            .gPara取得M(5).blnGetFlag = True
            .gPara取得M(6).blnGetFlag = True
            .gPara取得M(7).blnGetFlag = True
            .gPara取得M(8).blnGetFlag = True
            .gPara取得M(9).blnGetFlag = True
            .gPara取得M(10).blnGetFlag = True
            .gPara取得M(11).blnGetFlag = True
            .gPara取得M(12).blnGetFlag = True
            .gPara取得M(13).blnGetFlag = True
            .gPara取得M(14).blnGetFlag = True
            .gPara取得M(15).blnGetFlag = True
            .gPara取得M(18).blnGetFlag = True
            .gPara取得M(19).blnGetFlag = True
            .gPara取得M(20).blnGetFlag = True
            .gPara取得M(23).blnGetFlag = True
            .gPara取得M(26).blnGetFlag = True
            .gPara取得M(38).blnGetFlag = True
            .gPara取得M(41).blnGetFlag = True
            .gPara取得M(42).blnGetFlag = True
            .gPara取得M(43).blnGetFlag = True
            .gPara取得M(44).blnGetFlag = True
            .gPara取得M(29).blnGetFlag = True
            .gPara取得M(32).blnGetFlag = True
            .gPara取得M(36).blnGetFlag = True
            .gPara取得M(54).blnGetFlag = True
            .gPara取得M(55).blnGetFlag = True
            .gPara取得M(56).blnGetFlag = True

            '################################################################
            'ワークテーブルの取得条件設定
            '################################################################
            .gPara取得T(2).blnGetFlag = True
            .gPara取得T(3).blnGetFlag = True
            .gPara取得T(4).blnGetFlag = True
            .gPara取得T(5).blnGetFlag = True
            .gPara取得T(6).blnGetFlag = True
            .gPara取得T(7).blnGetFlag = True
            .gPara取得T(8).blnGetFlag = True
            .gPara取得T(11).blnGetFlag = True
            .gPara取得T(14).blnGetFlag = True
            .gPara取得T(17).blnGetFlag = True
            .gPara取得T(48).blnGetFlag = True
            .gPara取得T(24).blnGetFlag = True
            .gPara取得T(25).blnGetFlag = True

            '画面表示/即印刷時、シフト。
            .ShowDialog()


            'データーテーブル取得
            gDBTableM = .gdtbOutTableM
            ' Going from the last index down keeps removals from shifting rows not yet visited:
            ' with rows 0 to 3 and rows 1 and 2 to drop, index 3 is kept, 2 and 1 are removed, and
            ' 0 is kept. A DBNull DELDATE makes CInt throw.
            For intA = gDBTableM.Rows.Count - 1 To 0 Step -1
                myRow = gDBTableM.Rows(intA)
                If CInt(myRow("DELDATE")) <> 99999999 Then
                    gDBTableM.Rows.Remove(myRow)
                End If
            Next
            ' The T table is taken as it is, with no DELDATE filter.
            gDBTableT = .gdtbOutTableT

            mdecRec_Cnt_M = gDBTableM.Rows.Count
            mdecRec_Cnt_T = .gintRowCoT

            ' mdecRec_Cnt adds the detail form's own M and T counters rather than the filtered M
            ' count.
            mdecRec_Cnt = .gintRowCoM + .gintRowCoT

        End With
        ' Repaints the host after the modal detail form has closed.
        Me.Refresh()

        ' Only the count of M rows left after the DELDATE filter decides whether there is anything
        ' to output. Rows in the T table alone still lead to the no-data message.
        If mdecRec_Cnt_M > 0 Then
        Else
            Call SubNo_Data()

            blnReturn = False
        End If

        Return blnReturn

    End Function
    ''' <summary>
    ''' Shows message 15 when it exists, moves focus to the store From box when that box is enabled
    ''' and to the date From box otherwise, and resets the progress bar to 0; none of this happens
    ''' when the message lookup fails.
    ''' </summary>
    Private Sub SubNo_Data()
        With gobjCommDB
            If .FncGET_MSG(15, 15) Then
                MsgBox(.mstrMsg_1)
                If gFrmプリント範囲.txt店舗From.Enabled Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If
        End With
    End Sub

End Class
