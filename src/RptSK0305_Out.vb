Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

''' <summary>
''' Unbound ActiveReports report: FetchData supplies one gDBTableM row per detail line, and the slip
''' totals are read from gDBTableT.
''' </summary>
Public Class RptSK0305_Out
    Inherits ActiveReport

    ''' <summary>
    ''' Takes the key of Row_M, the row last set by FetchData, and copies that slip's quantity, cost
    ''' and retail totals from gDBTableT.
    ''' </summary>
    Private Sub Detail_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.BeforePrint
        ' The lookup key is rebuilt for every detail line: the company comes first, then seven
        ' columns of the current gDBTableM row. A line finds its totals only when gDBTableT has a
        ' row for exactly that combination of eight values.
        objKeyValueT(0) = gintIni会社
        objKeyValueT(1) = Row_M("S_DATE")
        objKeyValueT(2) = Row_M("TENPO")
        objKeyValueT(3) = Row_M("KUBN")
        objKeyValueT(4) = Row_M("SIIRE")
        objKeyValueT(5) = Row_M("SEQ")
        objKeyValueT(6) = Row_M("DDATE")
        objKeyValueT(7) = Row_M("DENP")

        ' Find matches the eight values against gDBTableT's primary key in key-column order, so
        ' gDBTableT needs a primary key of exactly these eight columns in this order, or Find
        ' throws. When no row matches, the three mdecSUM_D fields keep what they held before.
        Dim WKRow As DataRow = gDBTableT.Rows.Find(objKeyValueT)
        If WKRow IsNot Nothing Then
            ' The three totals are converted to Decimal implicitly under Option Strict Off. A
            ' DBNull or non-numeric value in TKOSU, TDKEIN or TUKEIN makes that conversion throw
            ' instead of leaving the field unchanged.
            mdecSUM_D_KOSU = WKRow("TKOSU")
            mdecSUM_D_DKEIN = WKRow("TDKEIN")
            mdecSUM_D_UKEIN = WKRow("TUKEIN")
        End If
    End Sub

    ''' <summary>
    ''' The bookmark path is read from label text across three sections. lblTENPO comes from the
    ''' detail section, lblTENPONM from the store header, and the date, category and slip-number
    ''' labels from the slip header, as InitializeReport binds them.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Each backslash starts a nested level in the bookmark tree: store, process date, slip
        ' date, both categories, then slip number.
        Detail.AddBookmark("(店舗：" & lblTENPO.Text & ")" & lblTENPONM.Text &
                           "\(処理日：" & lblS_DATE.Text & ")\(伝票日付：" &
                            lblDDATE.Text & ")\(区分１：" & lblKUBNNM1.Text & ")(区分２：" & lblKUBNNM2.Text &
                           ")\(伝票番号：" & lblDENP.Text & ")")

        ' mintLine is reset to 1 at each slip header and store footer, so the first line of every
        ' slip is White, the second WhiteSmoke, and so on alternately.
        If mintLine Mod 2 = 0 Then
            Me.Detail.BackColor = Color.WhiteSmoke
        Else
            Me.Detail.BackColor = Color.White
        End If

        mintLine = mintLine + 1
    End Sub

    ''' <summary>
    ''' Restarts line shading after each store total.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        mintLine = 1
    End Sub

    Private Sub GrpFDENP_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFDENP.BeforePrint
    End Sub

    ''' <summary>
    ''' Restarts line shading at each new slip.
    ''' </summary>
    Private Sub GrpHDENP_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpHDENP.Format
        mintLine = 1
    End Sub

#Region " ActiveReports デザイナで生成されたコード "

    ''' <summary>
    ''' No arguments are taken. Every input is read from shared globals: gDBTableM, gDBTableT, the
    ''' ini flags, the radio and header tables, and the print-range screen.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Field initializers, including the read of gDBTableM's row count, have already run at
        ' this point.
        InitializeReport()
    End Sub

    ''' <summary>
    ''' Zero-based index of the next gDBTableM row to read. It starts at 0, so the first FetchData
    ''' reads Rows(0), and only FetchData changes it.
    ''' </summary>
    Private mintRow As Integer = 0
    ''' <summary>
    ''' Line shading counter: odd values give White, even values WhiteSmoke.
    ''' </summary>
    Private mintLine As Integer = 1
    Private mintGyo As Integer
    Private mintDataMax As Integer
    ''' <summary>
    ''' Field initializers run when the report is constructed, so gDBTableM must already be filled
    ''' before New is called; rows added later are never fetched.
    ''' </summary>
    Private mintDetailMax As Integer = gDBTableM.Rows.Count
    Private mintMaxPage As Integer
    Private mintPage As Integer
    Private mbln1LinePrint As Boolean
    Private mintSeq As Integer
    Private mintTenpo As Integer
    Private mintInitFlag As Integer '「明細を出力する」クリック時
    ''' <summary>
    ''' The three mdecSUM_D fields are written only by Detail_BeforePrint, from the totals row it
    ''' finds. As Decimal fields they start at 0, so before the first successful Find they read as
    ''' zero.
    ''' </summary>
    Private mdecSUM_D_KOSU As Decimal '区分計_明細数
    Private mdecSUM_D_DKEIN As Decimal '区分計_売価原価
    Private mdecSUM_D_UKEIN As Decimal '区分計_売価金額
    Private mdecSUM_T_KOSU As Decimal '店舗集計_明細数
    Private mdecSUM_T_DKEIN As Decimal '店舗集計_売価原価
    Private mdecSUM_T_UKEIN As Decimal '店舗集計_売価金額
    ''' <summary>
    ''' Current gDBTableM row, set in FetchData and read in Detail_BeforePrint.
    ''' </summary>
    Dim Row_M As DataRow
    ''' <summary>
    ''' Eight key values, indices 0 to 7, in gDBTableT's primary-key order.
    ''' </summary>
    Dim objKeyValueT(7) As Object

    ''' <summary>
    ''' These WithEvents fields stay Nothing until InitializeReport assigns them from the loaded
    ''' layout. Only at that point do the Handles clauses on Detail, GrpHDENP, GrpFDENP and
    ''' GrpFTENPO attach their handlers.
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents GrpHTENPO As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents GrpHDENP As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents GrpFDENP As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents GrpFTENPO As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    ''' <summary>
    ''' The control fields below are filled by index in InitializeReport. Their declaration order
    ''' here has no effect; only the index used there must match the layout.
    ''' </summary>
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Label19 As DataDynamics.ActiveReports.Label
    Private lblTENPOCD As DataDynamics.ActiveReports.Label
    Private lblTENPONM As DataDynamics.ActiveReports.Label
    Private lblH1 As DataDynamics.ActiveReports.Label
    Private lblH2 As DataDynamics.ActiveReports.Label
    Private lblH3 As DataDynamics.ActiveReports.Label
    Private lblH4 As DataDynamics.ActiveReports.Label
    Private lblH5 As DataDynamics.ActiveReports.Label
    Private lblH6 As DataDynamics.ActiveReports.Label
    Private lblH7 As DataDynamics.ActiveReports.Label
    Private lblH8 As DataDynamics.ActiveReports.Label
    Private lblH9 As DataDynamics.ActiveReports.Label
    Private lblH10 As DataDynamics.ActiveReports.Label
    Private lblH17 As DataDynamics.ActiveReports.Label
    Private lblH11 As DataDynamics.ActiveReports.Label
    Private lblH12 As DataDynamics.ActiveReports.Label
    Private lblH13 As DataDynamics.ActiveReports.Label
    Private lblH14 As DataDynamics.ActiveReports.Label
    Private lblH15 As DataDynamics.ActiveReports.Label
    Private lblH16 As DataDynamics.ActiveReports.Label
    Private lblH18 As DataDynamics.ActiveReports.Label
    Private lblH19 As DataDynamics.ActiveReports.Label
    Private lblH20 As DataDynamics.ActiveReports.Label
    Private lblH21 As DataDynamics.ActiveReports.Label
    Private lblH22 As DataDynamics.ActiveReports.Label
    Private lblH23 As DataDynamics.ActiveReports.Label
    Private lblH24 As DataDynamics.ActiveReports.Label
    Private lblH25 As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private lblH37 As DataDynamics.ActiveReports.Label
    Private lblH38 As DataDynamics.ActiveReports.Label
    Private lbl13 As DataDynamics.ActiveReports.Label
    Private lblH50 As DataDynamics.ActiveReports.Label
    Private lblS_DATE As DataDynamics.ActiveReports.Label
    Private lblDDATE As DataDynamics.ActiveReports.Label
    Private lblKOSTIME As DataDynamics.ActiveReports.Label
    Private lblKUBNNM1 As DataDynamics.ActiveReports.Label
    Private lblKUBNNM2 As DataDynamics.ActiveReports.Label
    Private lblDENP As DataDynamics.ActiveReports.Label
    Private lblSIIRE As DataDynamics.ActiveReports.Label
    Private lblSIIRENM As DataDynamics.ActiveReports.Label
    Private lblTANTO As DataDynamics.ActiveReports.Label
    Private lblCYOUAI As DataDynamics.ActiveReports.Label
    Private lblCYOUAINM As DataDynamics.ActiveReports.Label
    Private lblSEQ As DataDynamics.ActiveReports.Label
    Private lblGYO As DataDynamics.ActiveReports.Label
    Private lblBUMON As DataDynamics.ActiveReports.Label
    Private lblJAN As DataDynamics.ActiveReports.Label
    Private lblSYOHNNM As DataDynamics.ActiveReports.Label
    Private lblKOSU As DataDynamics.ActiveReports.Label
    Private lblDKINN As DataDynamics.ActiveReports.Label
    Private lblDKEIN As DataDynamics.ActiveReports.Label
    Private lblUKINN As DataDynamics.ActiveReports.Label
    Private lblUKEIN As DataDynamics.ActiveReports.Label
    Private lblZEI As DataDynamics.ActiveReports.Label
    Private lblSK0305_SEQ As DataDynamics.ActiveReports.Label
    Private lblTENPO As DataDynamics.ActiveReports.Label
    Private lblBUMONNM As DataDynamics.ActiveReports.Label
    Private lblHINBAN_NM As DataDynamics.ActiveReports.Label
    Private lblCOLO_NM As DataDynamics.ActiveReports.Label
    Private lblSIZE_NM As DataDynamics.ActiveReports.Label
    Private lblKISETU_NM As DataDynamics.ActiveReports.Label
    Private lblERR As DataDynamics.ActiveReports.Label
    Private lblSORI As DataDynamics.ActiveReports.Label
    Private lblMAKER As DataDynamics.ActiveReports.Label
    Private lblSUM_T_KOSU As DataDynamics.ActiveReports.TextBox
    Private Label2 As DataDynamics.ActiveReports.Label
    Private lblSUM_T_DKEIN As DataDynamics.ActiveReports.TextBox
    Private lblSUM_T_UKEIN As DataDynamics.ActiveReports.TextBox
    Private Line2 As DataDynamics.ActiveReports.Line

    ''' <summary>
    ''' ActiveReports raises DataInitialize once at the start of a run, before the first FetchData.
    ''' For that reason the Fields.Add calls, the header values and the criteria labels are all set
    ''' up here.
    ''' </summary>
    Private Sub RptSK0305_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        ' With gintIniTotalPage = 1 the current-page box and its caption are hidden, Label6 moves
        ' left, and txtTotalPage sums over the whole report instead of resetting.
        If gintIniTotalPage = 1 Then
            Me.Label6.Left = 9.66F
            Me.txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            Me.txtPage.Visible = False
            Me.Label5.Visible = False
        End If

        ' The CYOUAI columns are shown only when this flag is 1; otherwise they keep their
        ' visibility from the layout.
        If gintIniCYOUAI = 1 Then
            Me.lblH37.Visible = True
            Me.lblH38.Visible = True
            Me.lblCYOUAI.Visible = True
            Me.lblCYOUAINM.Visible = True
        End If

        ' Fills the criteria and heading labels in the store header before any section is printed.
        sub検索条件設定処理()

        ' Both group footers are forced visible on every run, whatever visibility the layout gives
        ' them.
        GrpFDENP.Visible = True
        GrpFTENPO.Visible = True

        ' Flag 0 hides cost in the column headings, the detail line and the store total together.
        If gintIni下代表示 = 0 Then
            lblH20.Visible = False
            lblH21.Visible = False
            lblDKINN.Visible = False
            lblDKEIN.Visible = False
            lblSUM_T_DKEIN.Visible = False
        End If

        ' Unbound fields must exist before FetchData writes to them; every name assigned in
        ' FetchData needs an entry here.
        Fields.Add("PGMID")
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("TITLE")
        Fields.Add("SK0305_SEQ")
        Fields.Add("TENPO")
        Fields.Add("TENPOCD")
        Fields.Add("TENPONM")
        Fields.Add("S_DATE")
        Fields.Add("DDATE")
        Fields.Add("KOSTIME")
        Fields.Add("KUBNNM1")
        Fields.Add("KUBNNM2")
        Fields.Add("DENP")
        Fields.Add("SIIRE")
        Fields.Add("SIIRENM")
        Fields.Add("GYO")
        Fields.Add("TANTO")
        Fields.Add("BUMON")
        Fields.Add("JAN")
        Fields.Add("BUMONNM")
        Fields.Add("SYOHNNM")
        Fields.Add("MAKER")
        Fields.Add("HINBAN_NM")
        Fields.Add("COLO_NM")
        Fields.Add("SIZE_NM")
        Fields.Add("KISETU_NM")
        Fields.Add("KOSU")
        Fields.Add("DKINN")
        Fields.Add("DKEIN")
        Fields.Add("UKINN")
        Fields.Add("UKEIN")
        Fields.Add("ZEI")
        Fields.Add("ERR")
        Fields.Add("CYOUAI")
        Fields.Add("CYOUAINM")
        Fields.Add("SORI")

        Fields.Add("UNNSOU")
        Fields.Add("GNEBI")
        Fields.Add("GTOTAL")

        ' Counters start over for each run of the report.
        mintLine = 1
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True


        ' The program ID and version are set once per run here, not per row in FetchData.
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' Print sequence number, at least one digit and no separators.
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The print time is taken once, so every page of one run shows the same timestamp. The
        ' kanji in the pattern are not date specifiers and pass through as literal text.
        Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")
        Fields("TITLE").Value = gHeaderTitle

        ' Progress maximum; FetchData moves the position to the number of rows fetched so far.
        gcntFP.mcntFPintPbar(0) = mintDetailMax

    End Sub

    ''' <summary>
    ''' ActiveReports keeps calling FetchData until a call sets EOF to True. Each call that ends
    ''' with EOF False becomes one detail line built from the Fields values assigned during that
    ''' call.
    ''' </summary>
    Private Sub RptSK0305_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        'EOF True 時は、パラメータのdataArrays に値を設定しても無視される
        If mintRow > mintDetailMax - 1 Then
            ' mintRow is the zero-based index of the next row to fetch; once it reaches the row
            ' count the report ends, and an empty gDBTableM ends it at the first fetch.
            eArgs.EOF = True
            ' Returning before Row_M is touched avoids reading Rows(mintRow) past the end, which
            ' would throw. For example, with 3 rows, indices 0, 1 and 2 are fetched; at 3 the test
            ' 3 > 2 ends the data.
            Exit Sub
        End If

        ' Rows are read by position, so detail lines follow gDBTableM's current row order and no
        ' sorting happens here. Row_M stays set after this call and is what Detail_BeforePrint
        ' reads to build its key.
        Row_M = gDBTableM.Rows(mintRow)

        ' The CYOUAI name uses the same lookup as the supplier name.
        Fields("CYOUAI").Value = Format(Row_M("CYOUAI"), "#####0")
        Fields("CYOUAINM").Value = fncSIIRE_Nm_Get(Row_M("CYOUAI"))

        ' CInt throws on DBNull, so DELDATE has to be filled on every row; only the exact value
        ' 99999999 marks the line as an error.
        If CInt(Row_M("DELDATE")) = 99999999 Then
            Fields("ERR").Value = "エラー"
        Else
            Fields("ERR").Value = ""
        End If
        ' SEQ is copied without Format, so it prints as the raw column value, unlike the formatted
        ' codes around it.
        Fields("SK0305_SEQ").Value = Row_M("SEQ")
        ' TENPO and TENPOCD receive the same formatted store code.
        Fields("TENPO").Value = Format(Row_M("TENPO"), "####0")
        Fields("TENPOCD").Value = Format(Row_M("TENPO"), "####0")
        ' The store-name lookup is given the raw TENPO value, not the formatted text placed in
        ' TENPO and TENPOCD above.
        Fields("TENPONM").Value = FncTenpo_Nm_Get(Row_M("TENPO"))
        ' An 8-digit yyyymmdd number is printed with a slash after the fourth and the sixth digit;
        ' the slashes are literal characters in a numeric format.
        Fields("S_DATE").Value = Format(Row_M("S_DATE"), "0000/00/00")
        Fields("DDATE").Value = Format(Row_M("DDATE"), "0000/00/00")
        ' hhmmss held as a number and zero-padded to six digits: 93015 prints as "09:30:15".
        Fields("KOSTIME").Value = Format(Row_M("KOSTIME"), "00:00:00")

        ' Codes other than 1, 2, 3, 11 and 12 print a blank category.
        Select Case CInt(Row_M("KUBN"))
            Case 1
                Fields("KUBNNM1").Value = "仕入"
            Case 2
                Fields("KUBNNM1").Value = "返品"
            Case 3
                Fields("KUBNNM1").Value = "値引"
            Case 11
                Fields("KUBNNM1").Value = "現金仕入"
            Case 12
                Fields("KUBNNM1").Value = "現金返品"
            Case Else
                Fields("KUBNNM1").Value = ""
        End Select

        ' Only ITAK = 1 prints the consignment mark; any other value leaves it blank.
        If CInt(Row_M("ITAK")) = 1 Then
            Fields("KUBNNM2").Value = "委託"
        Else
            Fields("KUBNNM2").Value = ""
        End If

        ' In these '#' patterns the number of # signs sets no upper limit on digits. With
        ' "#######0", 123456789 still prints all nine digits, and 0 prints as "0" because of the
        ' final 0.
        Fields("DENP").Value = Format(Row_M("DENP"), "#######0")
        Fields("SIIRE").Value = Format(Row_M("SIIRE"), "#####0")
        Fields("SIIRENM").Value = fncSIIRE_Nm_Get(Row_M("SIIRE"))
        ' GYO gets no zero padding: 7 prints as "7" and 123 as "123".
        Fields("GYO").Value = Format(Row_M("GYO"), "##0")
        Fields("TANTO").Value = Format(Row_M("TANTO"), "####0")
        Fields("BUMON").Value = Format(Row_M("BUMON"), "###0")
        Fields("BUMONNM").Value = fncBUMON_Nm_Get(Row_M("BUMON"))
        ' JAN is formatted as a number, so it is neither padded nor grouped. A value of 49 prints
        ' as "49", and a 13-digit value prints in full.
        Fields("JAN").Value = Format(Row_M("JAN"), "############0")

        ' Receives the result of fnc商品_get; only when it is True is the name read from
        ' mudtSYOHN(0).mstrNM.
        Dim blnFlg As Boolean

        ' The lookup record is recreated for each row so nothing from the previous item's lookup
        ' carries over; only company, store and JAN are set as keys.
        ReDim gobjSyohn.mudtSYOHN(0)
        ' gobjSyohn is a shared object, so its mudtSYOHN array is replaced for every row fetched.
        ' The ReDim above leaves exactly one element, index 0.
        With gobjSyohn
            With .mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = Row_M("TENPO")
                ' mlngCD gets the JAN value through an implicit conversion under Option Strict
                ' Off. A DBNull JAN would make this assignment throw before the lookup runs.
                .mlngCD = Row_M("JAN")
            End With
            blnFlg = gobjSyohn.fnc商品_get()
            If blnFlg = True Then
                Fields("SYOHNNM").Value = .mudtSYOHN(0).mstrNM
            Else
                With gobjCommDB
                    ' When the item is not found, the text of message 87 is printed in its place;
                    ' if that message cannot be read either, SYOHNNM is not written for this row.
                    If .FncGET_MSG(87, 87) = True Then
                        Fields("SYOHNNM").Value = .mstrMsg_1
                    End If
                End With
            End If
        End With

        ' MAKER and HINBAN are copied as they stand, with no Format and no name lookup. The HINBAN
        ' column feeds the field named HINBAN_NM.
        Fields("MAKER").Value = Row_M("MAKER")
        Fields("HINBAN_NM").Value = Row_M("HINBAN")

        ' With gintColor_Select 0 the name comes from gfncその他名取得 kind 8 by COLONO; otherwise the
        ' COLOR text on the row is printed as is. Size below works the same way with kind 6.
        If gintColor_Select = 0 Then
            Fields("COLO_NM").Value = gfncその他名取得(8, Row_M("COLONO"))
        Else
            ' CStr throws on DBNull. So whenever this branch is taken, COLOR must hold a value on
            ' every row; the same rule holds for SSIZE in the size branch below.
            Fields("COLO_NM").Value = CStr(Row_M("COLOR"))
        End If

        If gintSize_Select = 0 Then
            Fields("SIZE_NM").Value = gfncその他名取得(6, Row_M("SIZENO"))
        Else
            Fields("SIZE_NM").Value = CStr(Row_M("SSIZE"))
        End If


        ' Season is always a name lookup, kind 3, with no raw-text option.
        Fields("KISETU_NM").Value = gfncその他名取得(3, Row_M("KISETU"))
        ' Quantities and amounts print with thousands separators and no decimals, for example
        ' 1234567 as "1,234,567"; any fraction is rounded away.
        Fields("KOSU").Value = Format(Row_M("KOSU"), "###,##0")
        ' The cost amounts are still formatted and written when gintIni下代表示 is 0. DataInitialize
        ' only hides their labels and headings; the field values themselves are always set.
        Fields("DKINN").Value = Format(Row_M("DKINN"), "###,##0")
        Fields("DKEIN").Value = Format(Row_M("DKEIN"), "###,##0")
        Fields("UKINN").Value = Format(Row_M("UKINN"), "###,##0")
        Fields("UKEIN").Value = Format(Row_M("UKEIN"), "###,##0")

        ' Only codes 0, 1 and 2 write ZEI; no value is written for other codes.
        If CInt(Row_M("TAXKUBN")) = 0 Then
            Fields("ZEI").Value = "外"
        ElseIf CInt(Row_M("TAXKUBN")) = 1 Then
            Fields("ZEI").Value = "内"
        ElseIf CInt(Row_M("TAXKUBN")) = 2 Then
            Fields("ZEI").Value = "非"
        End If


        ' Margin rate = (retail - cost) / retail. Example: UKINN 1000 and DKINN 700 give 300 /
        ' 1000 = 0.3, and the % in the format multiplies by 100 to print "30.00%".
        Dim dbSa As Decimal = CDec(Row_M("UKINN")) - CDec(Row_M("DKINN"))
        ' CDec throws on DBNull, so UKINN and DKINN must be filled on every row, even if the SORI
        ' column is not looked at.
        Dim dbUri As Decimal = CDec(Row_M("UKINN"))
        ' Zero retail would divide by zero; a negative retail or a negative margin is also printed
        ' as "??????".
        If 0 < dbUri And 0 <= dbSa Then
            ' The rate is a Decimal division rounded only by Format. Example: UKINN 300 and DKINN
            ' 200 give 100 / 300 = 0.3333…, which prints "33.33%". A cost below zero can push the
            ' rate past 100%: UKINN 1000 and DKINN -500 give 1.5, printed "150.00%".
            Fields("SORI").Value = Format(dbSa / dbUri, "#,##0.00%")
        Else
            ' Example: UKINN 1000 and DKINN 1200 give dbSa -200, so the test fails and the line
            ' shows "??????". UKINN 0 fails the first test whatever the cost.
            Fields("SORI").Value = "??????"
        End If

        ' Advanced only after every field is set, so the next fetch reads the following row.
        mintRow = mintRow + 1

        ' Progress position; its maximum was set to the row count in DataInitialize.
        gcntFP.mcntFPintPbar(1) = mintRow
        ' Called once for every fetched row, always with the argument 6, after the new position
        ' has been stored.
        gcntFP.cntsubFP_Disp(6)
        ' Setting EOF to False tells ActiveReports this call produced a row. The Fields values
        ' assigned above become the next detail line.
        eArgs.EOF = False

    End Sub

    Public Sub InitializeReport()
        ' Controls are bound below by their index within each section of this layout, so adding,
        ' removing or reordering controls in the layout file shifts every later index; a wrong
        ' index either makes CType throw an InvalidCastException or wires a field to the wrong
        ' control.
        Me.LoadLayout(Me.GetType, "SK0305.RptSK0305_Out.rpx")
        ' Assigning each WithEvents section field here is what wires its Handles clauses. If one
        ' of these assignments is dropped, the matching handler in this class silently stops
        ' running.
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHTENPO = CType(Me.Sections("GrpHTENPO"), DataDynamics.ActiveReports.GroupHeader)
        Me.GrpHDENP = CType(Me.Sections("GrpHDENP"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GrpFDENP = CType(Me.Sections("GrpFDENP"), DataDynamics.ActiveReports.GroupFooter)
        Me.GrpFTENPO = CType(Me.Sections("GrpFTENPO"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        ' PageHeader controls use indices 0 to 11. txtPage (8) and Label5 (10) are the two that
        ' DataInitialize can hide, and Label6 (11) is the one it moves.
        Me.txtHead = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label1 = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.Label)
        Me.txtPGMID = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtVer = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls(11), DataDynamics.ActiveReports.Label)
        ' GrpHTENPO holds 76 controls, indices 0 to 75. They mix two Lines, the ten criteria
        ' slots, the radio labels and the column headings that sub検索条件設定処理 fills.
        Me.Line1 = CType(Me.GrpHTENPO.Controls(0), DataDynamics.ActiveReports.Line)
        Me.Label19 = CType(Me.GrpHTENPO.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblTENPOCD = CType(Me.GrpHTENPO.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblTENPONM = CType(Me.GrpHTENPO.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblH1 = CType(Me.GrpHTENPO.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblH2 = CType(Me.GrpHTENPO.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblH3 = CType(Me.GrpHTENPO.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblH4 = CType(Me.GrpHTENPO.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblH5 = CType(Me.GrpHTENPO.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lblH6 = CType(Me.GrpHTENPO.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lblH7 = CType(Me.GrpHTENPO.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lblH8 = CType(Me.GrpHTENPO.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lblH9 = CType(Me.GrpHTENPO.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lblH10 = CType(Me.GrpHTENPO.Controls(13), DataDynamics.ActiveReports.Label)
        ' lblH17 sits at index 14, between lblH10 and lblH11. The index follows the layout's
        ' control order, not the label's number.
        Me.lblH17 = CType(Me.GrpHTENPO.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lblH11 = CType(Me.GrpHTENPO.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lblH12 = CType(Me.GrpHTENPO.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lblH13 = CType(Me.GrpHTENPO.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lblH14 = CType(Me.GrpHTENPO.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lblH15 = CType(Me.GrpHTENPO.Controls(19), DataDynamics.ActiveReports.Label)
        Me.lblH16 = CType(Me.GrpHTENPO.Controls(20), DataDynamics.ActiveReports.Label)
        Me.lblH18 = CType(Me.GrpHTENPO.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lblH19 = CType(Me.GrpHTENPO.Controls(22), DataDynamics.ActiveReports.Label)
        Me.lblH20 = CType(Me.GrpHTENPO.Controls(23), DataDynamics.ActiveReports.Label)
        Me.lblH21 = CType(Me.GrpHTENPO.Controls(24), DataDynamics.ActiveReports.Label)
        Me.lblH22 = CType(Me.GrpHTENPO.Controls(25), DataDynamics.ActiveReports.Label)
        Me.lblH23 = CType(Me.GrpHTENPO.Controls(26), DataDynamics.ActiveReports.Label)
        Me.lblH24 = CType(Me.GrpHTENPO.Controls(27), DataDynamics.ActiveReports.Label)
        Me.lblH25 = CType(Me.GrpHTENPO.Controls(28), DataDynamics.ActiveReports.Label)
        Me.lbl1 = CType(Me.GrpHTENPO.Controls(29), DataDynamics.ActiveReports.Label)
        Me.lbl2 = CType(Me.GrpHTENPO.Controls(30), DataDynamics.ActiveReports.Label)
        Me.lbl3 = CType(Me.GrpHTENPO.Controls(31), DataDynamics.ActiveReports.Label)
        Me.lbl4 = CType(Me.GrpHTENPO.Controls(32), DataDynamics.ActiveReports.Label)
        Me.lbl5 = CType(Me.GrpHTENPO.Controls(33), DataDynamics.ActiveReports.Label)
        Me.lbl6 = CType(Me.GrpHTENPO.Controls(34), DataDynamics.ActiveReports.Label)
        Me.lbl1Kara = CType(Me.GrpHTENPO.Controls(35), DataDynamics.ActiveReports.Label)
        Me.lbl2Kara = CType(Me.GrpHTENPO.Controls(36), DataDynamics.ActiveReports.Label)
        ' lbl4Kara comes before lbl3Kara at indices 37 and 38, and the From and To labels of slots
        ' 3 and 4 interleave at 43 to 46. Only the index has to match the layout, not the name
        ' order.
        Me.lbl4Kara = CType(Me.GrpHTENPO.Controls(37), DataDynamics.ActiveReports.Label)
        Me.lbl3Kara = CType(Me.GrpHTENPO.Controls(38), DataDynamics.ActiveReports.Label)
        Me.lbl1From = CType(Me.GrpHTENPO.Controls(39), DataDynamics.ActiveReports.Label)
        Me.lbl1To = CType(Me.GrpHTENPO.Controls(40), DataDynamics.ActiveReports.Label)
        Me.lbl2From = CType(Me.GrpHTENPO.Controls(41), DataDynamics.ActiveReports.Label)
        Me.lbl2To = CType(Me.GrpHTENPO.Controls(42), DataDynamics.ActiveReports.Label)
        Me.lbl3From = CType(Me.GrpHTENPO.Controls(43), DataDynamics.ActiveReports.Label)
        Me.lbl4From = CType(Me.GrpHTENPO.Controls(44), DataDynamics.ActiveReports.Label)
        Me.lbl3To = CType(Me.GrpHTENPO.Controls(45), DataDynamics.ActiveReports.Label)
        Me.lbl4To = CType(Me.GrpHTENPO.Controls(46), DataDynamics.ActiveReports.Label)
        Me.lbl5Kara = CType(Me.GrpHTENPO.Controls(47), DataDynamics.ActiveReports.Label)
        Me.lbl6Kara = CType(Me.GrpHTENPO.Controls(48), DataDynamics.ActiveReports.Label)
        Me.lbl5From = CType(Me.GrpHTENPO.Controls(49), DataDynamics.ActiveReports.Label)
        Me.lbl6From = CType(Me.GrpHTENPO.Controls(50), DataDynamics.ActiveReports.Label)
        Me.lbl5To = CType(Me.GrpHTENPO.Controls(51), DataDynamics.ActiveReports.Label)
        Me.lbl6To = CType(Me.GrpHTENPO.Controls(52), DataDynamics.ActiveReports.Label)
        Me.lbl7 = CType(Me.GrpHTENPO.Controls(53), DataDynamics.ActiveReports.Label)
        Me.lbl8 = CType(Me.GrpHTENPO.Controls(54), DataDynamics.ActiveReports.Label)
        Me.lbl7Kara = CType(Me.GrpHTENPO.Controls(55), DataDynamics.ActiveReports.Label)
        Me.lbl8Kara = CType(Me.GrpHTENPO.Controls(56), DataDynamics.ActiveReports.Label)
        Me.lbl7From = CType(Me.GrpHTENPO.Controls(57), DataDynamics.ActiveReports.Label)
        Me.lbl8From = CType(Me.GrpHTENPO.Controls(58), DataDynamics.ActiveReports.Label)
        Me.lbl7To = CType(Me.GrpHTENPO.Controls(59), DataDynamics.ActiveReports.Label)
        Me.lbl8To = CType(Me.GrpHTENPO.Controls(60), DataDynamics.ActiveReports.Label)
        Me.lbl9 = CType(Me.GrpHTENPO.Controls(61), DataDynamics.ActiveReports.Label)
        Me.lbl10 = CType(Me.GrpHTENPO.Controls(62), DataDynamics.ActiveReports.Label)
        Me.lbl9Kara = CType(Me.GrpHTENPO.Controls(63), DataDynamics.ActiveReports.Label)
        Me.lbl9From = CType(Me.GrpHTENPO.Controls(64), DataDynamics.ActiveReports.Label)
        Me.lbl10From = CType(Me.GrpHTENPO.Controls(65), DataDynamics.ActiveReports.Label)
        Me.lbl9To = CType(Me.GrpHTENPO.Controls(66), DataDynamics.ActiveReports.Label)
        Me.lbl10To = CType(Me.GrpHTENPO.Controls(67), DataDynamics.ActiveReports.Label)
        Me.lbl10Kara = CType(Me.GrpHTENPO.Controls(68), DataDynamics.ActiveReports.Label)
        ' Index 69 is a Line, not a Label. Casting it to Label, or moving a Label into this index,
        ' would throw InvalidCastException.
        Me.LineHead = CType(Me.GrpHTENPO.Controls(69), DataDynamics.ActiveReports.Line)
        Me.lbl12 = CType(Me.GrpHTENPO.Controls(70), DataDynamics.ActiveReports.Label)
        Me.lbl11 = CType(Me.GrpHTENPO.Controls(71), DataDynamics.ActiveReports.Label)
        Me.lblH37 = CType(Me.GrpHTENPO.Controls(72), DataDynamics.ActiveReports.Label)
        Me.lblH38 = CType(Me.GrpHTENPO.Controls(73), DataDynamics.ActiveReports.Label)
        Me.lbl13 = CType(Me.GrpHTENPO.Controls(74), DataDynamics.ActiveReports.Label)
        Me.lblH50 = CType(Me.GrpHTENPO.Controls(75), DataDynamics.ActiveReports.Label)
        ' GrpHDENP controls use indices 0 to 11. Detail_Format reads lblS_DATE, lblDDATE,
        ' lblKUBNNM1, lblKUBNNM2 and lblDENP for the bookmark. The CYOUAI flag in DataInitialize
        ' shows lblCYOUAI and lblCYOUAINM.
        Me.lblS_DATE = CType(Me.GrpHDENP.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblDDATE = CType(Me.GrpHDENP.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblKOSTIME = CType(Me.GrpHDENP.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblKUBNNM1 = CType(Me.GrpHDENP.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblKUBNNM2 = CType(Me.GrpHDENP.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblDENP = CType(Me.GrpHDENP.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblSIIRE = CType(Me.GrpHDENP.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblSIIRENM = CType(Me.GrpHDENP.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblTANTO = CType(Me.GrpHDENP.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lblCYOUAI = CType(Me.GrpHDENP.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lblCYOUAINM = CType(Me.GrpHDENP.Controls(10), DataDynamics.ActiveReports.Label)

        Me.lblSEQ = CType(Me.GrpHDENP.Controls(11), DataDynamics.ActiveReports.Label)
        ' Detail controls, indices 0 to 19 in layout order.
        Me.lblGYO = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblBUMON = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblJAN = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblSYOHNNM = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblKOSU = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblDKINN = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblDKEIN = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblUKINN = CType(Me.Detail.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblUKEIN = CType(Me.Detail.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lblZEI = CType(Me.Detail.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lblSK0305_SEQ = CType(Me.Detail.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lblTENPO = CType(Me.Detail.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lblBUMONNM = CType(Me.Detail.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lblHINBAN_NM = CType(Me.Detail.Controls(13), DataDynamics.ActiveReports.Label)
        Me.lblCOLO_NM = CType(Me.Detail.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lblSIZE_NM = CType(Me.Detail.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lblKISETU_NM = CType(Me.Detail.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lblERR = CType(Me.Detail.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lblSORI = CType(Me.Detail.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lblMAKER = CType(Me.Detail.Controls(19), DataDynamics.ActiveReports.Label)
        ' The three store-total controls are TextBoxes despite their lbl prefix. The CType target
        ' must stay TextBox as long as the layout holds TextBoxes at these indices.
        Me.lblSUM_T_KOSU = CType(Me.GrpFTENPO.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label2 = CType(Me.GrpFTENPO.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblSUM_T_DKEIN = CType(Me.GrpFTENPO.Controls(2), DataDynamics.ActiveReports.TextBox)
        Me.lblSUM_T_UKEIN = CType(Me.GrpFTENPO.Controls(3), DataDynamics.ActiveReports.TextBox)
        Me.Line2 = CType(Me.GrpFTENPO.Controls(4), DataDynamics.ActiveReports.Line)
    End Sub

#End Region

#Region " 帳票初期処理 "

    ''' <summary>
    ''' Builds the search-criteria block of the store header: range rows sorted by screen position
    ''' into up to ten label slots, the three radio choices into lbl11 to lbl13, and the column
    ''' headings.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        ' Receives the POSY-sorted copy of the criteria rows that Sub検索条件設定 reads by position.
        Dim dtbTitle As DataTable
        Dim intCheck As Integer '選択項目数
        ' Starts as a new table with no columns; subdtbTitle_New_Set gives it the five columns
        ' that every later step expects.
        Dim dtbTemp As New DataTable

        Dim strSort As String

        ' "POSY" with no ASC or DESC sorts ascending, so criteria print in the same top-to-bottom
        ' order as on the screen.
        strSort = " POSY "
        subdtbTitle_New_Set(dtbTemp) '検索タイトルテーブル作成

        ' Sub検索条件格納 raises this once for each row it adds, so it ends as the last row index, or -1
        ' when nothing was selected.
        intCheck = -1 '0 origin

        ' intCheck goes in ByRef and comes back as the number of rows minus one. For example,
        ' three selected criteria leave it at 2.
        Sub検索条件格納(dtbTemp, intCheck)

        Dim dv As DataView
        dv = dtbTemp.DefaultView ' 全体のデフォルト ビュー
        ' 並び替えをする列名で Sort プロパティを設定します。
        dv.Sort = strSort
        ' DataTable.Rows ignores the view's sort, so the rows are copied in view order into an
        ' empty clone. Sub検索条件設定 reads them by position and needs them in POSY order.
        dtbTitle = dtbTemp.Clone
        Dim dr As DataRowView
        For Each dr In dv
            ' ImportRow copies each row's values into dtbTitle, so its row positions follow the
            ' order the sorted view gives.
            dtbTitle.ImportRow(dr.Row)
        Next dr

        dtbTemp.Clear()
        ' The sorted copy replaces the unsorted table from here on.
        dtbTemp = dtbTitle

        ' intCheck bounds the loop there; with -1 no slot is filled.
        Sub検索条件設定(dtbTemp, intCheck)
        dtbTemp = Nothing

        '選択々データ設定
        Dim i As Integer

        ' Radio group 2 fills lbl11, group 1 fills lbl12 and group 3 fills lbl13.
        i = 2
        ' Labels for unselected radio groups keep their layout visibility. A type outside 1 to 8
        ' shows the label without setting its text.
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl11.Visible = True
            ' gintRbn2_Type picks which of the eight option names follows the group name in lbl11.
            Select Case gintRbn2_Type
                Case 1 '取込日
                    ' The printed text is the group name, then two spaces from Space(2), then the
                    ' chosen option's name.
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2 '入荷日
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3 '伝票日付
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4 '登録日
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5 '画面表示順
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6 '店舗_部門_行
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7 '仕入先_入荷日_伝票番号
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8 '仕入先_伝票番号_行
                    lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If

        ' Group 1 follows the same pattern, filling lbl12, with gintRbn1_Type choosing the option.
        i = 1
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl12.Visible = True
            Select Case gintRbn1_Type
                Case 1 '取込日
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2 '入荷日
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3 '伝票日付
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4 '登録日
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5 '画面表示順
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6 '店舗_部門_行
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7 '仕入先_入荷日_伝票番号
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8 '仕入先_伝票番号_行
                    lbl12.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If

        ' Group 3 follows the same pattern, filling lbl13, with gintRbn3_Type choosing the option.
        i = 3
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl13.Visible = True
            Select Case gintRbn3_Type
                Case 1 '取込日
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2 '入荷日
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3 '伝票日付
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4 '登録日
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5 '画面表示順
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6 '店舗_部門_行
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7 '仕入先_入荷日_伝票番号
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8 '仕入先_伝票番号_行
                    lbl13.Text = gudtラジオボックス項目Data(i).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If

        i = 1
        ' lblH1 to lblH24 take headings 1 to 24 of entry 1 by matching number. The label-to-slot
        ' mapping only diverges for lblH25, lblH37, lblH38 and lblH50 below.
        lblH1.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
        lblH2.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        lblH3.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
        lblH4.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
        lblH5.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5
        lblH6.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm6
        lblH7.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm7
        lblH8.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm8
        lblH9.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm9
        lblH10.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm10
        lblH11.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm11
        lblH12.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm12
        lblH13.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm13
        lblH14.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm14
        lblH15.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm15
        lblH16.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm16
        lblH17.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm17
        lblH18.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm18
        lblH19.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm19
        ' lblH20 and lblH21 receive their text here even when cost is not shown. DataInitialize
        ' calls this method first and hides them afterwards, so the order of those two steps has
        ' no effect on the result.
        lblH20.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm20
        lblH21.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm21
        lblH22.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm22
        lblH23.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm23
        lblH24.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm24
        ' Headings are taken by slot, not by label number: lblH25 gets slot 27, and lblH37 and
        ' lblH38 get slots 25 and 26.
        lblH25.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm27
        lblH37.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm25
        lblH38.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm26
        ' A String compared with = Nothing in VB is true for both Nothing and "", so an empty
        ' heading also falls back to "ブランド".
        If gudt帳票ヘッダー項目Data(i).mstrHeaderNm31 = Nothing Then
            lblH50.Text = "ブランド"
        Else
            lblH50.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm31
        End If
    End Sub

    ''' <summary>
    ''' Adds the five columns to a new, empty table; calling it twice on the same table throws,
    ''' because the column names already exist.
    ''' </summary>
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)

        ' Clear removes nothing from a new table; it only matters if the table passed in already
        ' has rows.
        dtbtitle.Clear()
        dtbtitle.Columns.Add("NAME", GetType(String))
        ' POSY is typed Integer, so the DataView sort is numeric. Positions 9 and 10 sort as 9
        ' then 10; as strings, "10" would come before "9".
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        dtbtitle.Columns.Add("TO", GetType(String))
        ' TOFLAG is Integer because Sub検索条件設定 compares CInt(TOFLAG) with 1 to decide whether the
        ' "to" labels are shown.
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))
        ' These defaults matter: rows that never set TO or TOFLAG come out as "" and 0, so
        ' CInt(TOFLAG) in Sub検索条件設定 never meets DBNull and the "to" part stays hidden.
        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("TO").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Adds one row per selected criterion on the print-range screen, items 1 to 23, and returns
    ''' the last row index in intJ. Asterisks are stripped from the item names.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        ' Everything below reads the print-range screen's state as it is when DataInitialize runs.
        ' That means its item table gudt項目Data (flag, screen position, name, to-flag) and the
        ' current Text of its from and to boxes.
        With gFrmプリント範囲
            Dim intI As Integer
            Dim dtbRow As DataRow

            ' The loop visits every integer from ConKey01 to ConKey23. The Select handles only the
            ' item matching the current value; any value that matches no Case adds nothing.
            For intI = ConKey01 To ConKey23

                Select Case intI
                    Case ConKey01
                        ' The store row is added when the store range is selected or when a single
                        ' store is fixed (gintIni処理店舗 not 99999); with a fixed store only the from
                        ' value is printed.
                        If .gudt項目Data(intI).mintFlag = 1 Or gintIni処理店舗 <> 99999 Then
                            ' intJ is raised in the same step as each Rows.Add, so after every add
                            ' it equals the index of the newest row. Sub検索条件設定 depends on that
                            ' when it reads Rows(0) to Rows(intJ).
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            ' The from value is the store text exactly as typed on the screen. For
                            ' a fixed store, TO and TOFLAG stay at their defaults of "" and 0.
                            dtbRow("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                dtbRow("TO") = gFrmプリント範囲.txt店舗To.Text
                                dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                        ' Flags 10 and 11 print "自由選択" with no range. With a fixed store and one
                        ' of these flags, item 1 adds two rows.
                        If .gudt項目Data(intI).mintFlag = 10 Or .gudt項目Data(intI).mintFlag = 11 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = "自由選択"
                            dtbRow("TO") = ""
                            dtbRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey02
                        ' Item 2 follows the visibility of the year-month label on the screen
                        ' rather than its flag.
                        If gFrmプリント範囲.lbl年月.Visible = True Then '選択の時
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt年月From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt年月To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey03
                        ' Item 3 adds a row only for flag 1; flags 10 and 11 add nothing for this
                        ' item.
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt日付From.Text
                            ' The to value is printed only while the to box is visible on the
                            ' screen.
                            If gFrmプリント範囲.txt日付To.Visible = True Then
                                dtbRow("TO") = gFrmプリント範囲.txt日付To.Text
                                dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey04
                        ' Items 4 and 5, like most items, copy the screen's from and to text
                        ' unchanged. The printed range therefore looks exactly as it was typed,
                        ' with no formatting or lookup.
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt大分類From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt大分類To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey05
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt分類From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt分類To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey06
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt部門From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt部門To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                        ' Item 6 has the same free-selection branch as item 1 but no fixed-store
                        ' exception. Only flag 1 adds its range row.
                        If .gudt項目Data(intI).mintFlag = 10 Or .gudt項目Data(intI).mintFlag = 11 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = "自由選択"
                            dtbRow("TO") = ""
                            dtbRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey07
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt仕入先To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                        ' Items 7 and 8 repeat item 6's pair of branches: flag 1 adds a range row,
                        ' and flag 10 or 11 adds a "自由選択" row.
                        If .gudt項目Data(intI).mintFlag = 10 Or .gudt項目Data(intI).mintFlag = 11 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = "自由選択"
                            dtbRow("TO") = ""
                            dtbRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey08
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                        If .gudt項目Data(intI).mintFlag = 10 Or .gudt項目Data(intI).mintFlag = 11 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = "自由選択"
                            dtbRow("TO") = ""
                            dtbRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey09
                        ' Items 9 to 18 and 20 to 23 have no free-selection branch. For them only
                        ' flag 1 adds a row, and every other flag value adds none.
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt商品From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt商品To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey10
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt得意先From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt得意先To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey11
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt担当者From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt担当者To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey12
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtクラスTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey13
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt委託From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt委託To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey14
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtレポートTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey15
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtレジTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey16

                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt品番From.Text
                            ' VB names are not case-sensitive, so the lower-case "to" in txt品番to
                            ' resolves the same way as "To" would.
                            dtbRow("TO") = gFrmプリント範囲.txt品番to.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey17

                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtカラーTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey18
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            dtbRow("TO") = gFrmプリント範囲.txtサイズTo.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If

                    Case ConKey19
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt季節From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt季節To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                        ' Item 19 is the last item with the free-selection branch. As for items 1,
                        ' 6, 7 and 8, flag 10 or 11 gives a row with an empty TO and TOFLAG 0.
                        If .gudt項目Data(intI).mintFlag = 10 Or .gudt項目Data(intI).mintFlag = 11 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = "自由選択"
                            dtbRow("TO") = ""
                            dtbRow("TOFLAG") = 0
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                    Case ConKey20
                        ' Items 20 to 23 each read their own 年月日 text-box pair, copied as typed
                        ' with no date formatting.
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt年月日From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt年月日To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                    Case ConKey21
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt年月日２To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                    Case ConKey22
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt年月日３To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                    Case ConKey23
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ = intJ + 1
                            dtbRow = dtbTitle.NewRow
                            dtbRow("POSY") = .gudt項目Data(intI).mintPosY
                            dtbRow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            dtbRow("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            dtbRow("TO") = gFrmプリント範囲.txt年月日４To.Text
                            dtbRow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(dtbRow)
                        End If
                End Select
            Next
        End With
    End Sub

    ''' <summary>
    ''' Fills label slots 1 to 10 from rows 0 to intmax in order; rows after the tenth match no Case
    ''' and are not printed.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)
        Dim dtbrow As DataRow
        Dim i As Integer

        ' intmax is the index of the last row. With -1 the body never runs; with 12 rows all 12
        ' are read, but only rows 0 to 9 reach a Case.
        For i = 0 To intmax

            ' Rows(i) exists for every i up to intmax, because intmax was counted up in step with
            ' each row added before the sort copy.
            dtbrow = dtbTitle.Rows(i)

            Select Case i

                Case 0
                    ' TOFLAG 1 shows the "から" separator and the to value; otherwise only the name
                    ' and the from value are shown.
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl1Kara.Visible = True
                        Me.lbl1To.Visible = True
                        ' TO is converted from Object to String implicitly under Option Strict
                        ' Off. For rows where TO was never set, the column default "" is printed.
                        lbl1To.Text = dtbrow("TO")
                    End If
                    ' The name and from labels are made visible for every filled slot. Nothing
                    ' here hides a label, so slots after the last row keep whatever visibility the
                    ' layout gives them.
                    Me.lbl1.Visible = True
                    Me.lbl1From.Visible = True
                    lbl1.Text = dtbrow("NAME")
                    lbl1From.Text = dtbrow("FROM")
                ' Slots 2 to 10 repeat the slot-1 logic, each with its own four labels and Kara
                ' separator. A change to one slot has to be made in all ten Case blocks to keep
                ' them consistent.
                Case 1
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl2Kara.Visible = True
                        Me.lbl2To.Visible = True
                        lbl2To.Text = dtbrow("TO")
                    End If
                    Me.lbl2.Visible = True
                    Me.lbl2From.Visible = True
                    lbl2.Text = dtbrow("NAME")
                    lbl2From.Text = dtbrow("FROM")
                Case 2
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl3Kara.Visible = True
                        Me.lbl3To.Visible = True
                        lbl3To.Text = dtbrow("TO")
                    End If
                    Me.lbl3.Visible = True
                    Me.lbl3From.Visible = True
                    lbl3.Text = dtbrow("NAME")
                    lbl3From.Text = dtbrow("FROM")
                Case 3
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl4Kara.Visible = True
                        Me.lbl4To.Visible = True
                        lbl4To.Text = dtbrow("TO")
                    End If
                    Me.lbl4.Visible = True
                    Me.lbl4From.Visible = True
                    lbl4.Text = dtbrow("NAME")
                    lbl4From.Text = dtbrow("FROM")
                Case 4
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl5Kara.Visible = True
                        Me.lbl5To.Visible = True
                        lbl5To.Text = dtbrow("TO")
                    End If
                    Me.lbl5.Visible = True
                    Me.lbl5From.Visible = True
                    lbl5.Text = dtbrow("NAME")
                    lbl5From.Text = dtbrow("FROM")
                Case 5
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl6Kara.Visible = True
                        Me.lbl6To.Visible = True
                        lbl6To.Text = dtbrow("TO")
                    End If
                    Me.lbl6.Visible = True
                    Me.lbl6From.Visible = True
                    lbl6.Text = dtbrow("NAME")
                    lbl6From.Text = dtbrow("FROM")
                Case 6
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl7Kara.Visible = True
                        Me.lbl7To.Visible = True
                        lbl7To.Text = dtbrow("TO")
                    End If
                    Me.lbl7.Visible = True
                    Me.lbl7From.Visible = True
                    lbl7.Text = dtbrow("NAME")
                    lbl7From.Text = dtbrow("FROM")
                Case 7
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl8Kara.Visible = True
                        Me.lbl8To.Visible = True
                        lbl8To.Text = dtbrow("TO")
                    End If
                    Me.lbl8.Visible = True
                    Me.lbl8From.Visible = True
                    lbl8.Text = dtbrow("NAME")
                    lbl8From.Text = dtbrow("FROM")
                Case 8
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl9Kara.Visible = True
                        Me.lbl9To.Visible = True
                        lbl9To.Text = dtbrow("TO")
                    End If
                    Me.lbl9.Visible = True
                    Me.lbl9From.Visible = True
                    lbl9.Text = dtbrow("NAME")
                    lbl9From.Text = dtbrow("FROM")
                Case 9
                    If CInt(dtbrow("TOFLAG")) = 1 Then
                        Me.lbl10Kara.Visible = True
                        Me.lbl10To.Visible = True
                        lbl10To.Text = dtbrow("TO")
                    End If
                    Me.lbl10.Visible = True
                    Me.lbl10From.Visible = True
                    lbl10.Text = dtbrow("NAME")
                    lbl10From.Text = dtbrow("FROM")

            End Select
        Next
    End Sub

#End Region

End Class
