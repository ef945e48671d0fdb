Option Strict On
Option Explicit On

'*******************************
'   モニター明細データ取得（gintTABLE 36: 仕入モニター）
'*******************************
Public Class Frmモニター明細
    Inherits Form

    Public Structure udtPara基本
        Public blnWhereFlag As Boolean
        Public lngFrom As Long
        Public lngTo As Long
        Public intOrderBy As Integer
    End Structure
    Public Structure udtPara取得
        Public blnGetFlag As Boolean
    End Structure

    Public gcnnMate As OracleConnection
    Public gintBaraType, gintTABLE As Integer
    Public gblnGeT明細, gblnGet合計, gblnFrmDisp, gblnSIIRE_ERR, gblnSort As Boolean
    Public gPara基本(29) As udtPara基本
    Public gPara取得M(56) As udtPara取得
    Public gPara取得T(48) As udtPara取得
    Public mudtTENPO_SET(), mudtBUMON_SET(), mudtSIIRE_SET(), mudtMAKER_SET(), mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean
    Public gdtbOutTableM As New DataTable
    Public gdtbOutTableT As New DataTable
    Public gintRowCoM, gintRowCoT As Integer
    Private WithEvents mtmrGo As New Timer With {.Interval = 10}

    ''' <summary>
    ''' Column of each gPara基本 index (a position in the list; "" has no column).
    ''' 01 処理日, 03 店舗, 04 大分類, 05 分類, 06 部門, 07 仕入先, 08 メーカー, 09 クラス, 10 商品,
    ''' 11 担当者, 12 得意先, 18 取引区分, 20 伝票番号, 25 伝票日付, 29 季節.
    ''' </summary>
    Private ReadOnly mstrCol基本() As String = Split(",S_DATE,,TENPO,DAIBUN,BUNRUI,BUMON,SIIRE,MAKER,CLASS,JAN,TANTO,KYAKU,,,,,,KUBN,,DENP,,,,,DDATE,,,,KISETU", ",")
    ''' <summary>
    ''' Column of SIIREMON_M for each gPara取得M index: 02-15 TENPO..BUMON, 18 JAN, 19 MAKER, 20 HINBAN,
    ''' 23 COLONO, 26 COLOR, 29 SIZENO, 32 SSIZE, 36 KISETU, 38 KOSU, 41-44 DKINN..UKEIN, 54 TAXKUBN.
    ''' </summary>
    Private ReadOnly mstrColM() As String = Split(",,TENPO,S_DATE,DDATE,KOSTIME,KUBN,ITAK,DENP,SIIRE,CYOUAI,SEQ,GYO,DELDATE,TANTO,BUMON,,,JAN,MAKER,HINBAN,,,COLONO,,,COLOR,,,SIZENO,,,SSIZE,,,,KISETU,,KOSU,,,DKINN,DKEIN,UKINN,UKEIN,,,,,,,,,,TAXKUBN,,", ",")
    ''' <summary>
    ''' Column of SIIREMON_T for each gPara取得T index: 02-08 KAISYA..DDATE, 11 DENP, 14 TKOSU,
    ''' 17 TDKEIN, 24 TUKEIN.
    ''' </summary>
    Private ReadOnly mstrColT() As String = Split(",,KAISYA,S_DATE,TENPO,KUBN,SIIRE,SEQ,DDATE,,,DENP,,,TKOSU,,,TDKEIN,,,,,,,TUKEIN", ",")

    Public Sub New()
        Text = "データ取得中"
        ClientSize = New Size(300, 60)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(New Label With {.Text = "データ取得中です。しばらくお待ちください。", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

    ''' <summary>
    ''' Clears every condition, column choice, free selection, flag and result.
    ''' </summary>
    Public Sub subPara_new()
        gintBaraType = 0
        gintTABLE = 0
        gblnGeT明細 = False
        gblnGet合計 = False
        gblnFrmDisp = False
        gblnSIIRE_ERR = False
        gblnSort = False
        ReDim gPara基本(29)
        ReDim gPara取得M(56)
        ReDim gPara取得T(48)
        ReDim mudtTENPO_SET(-1), mudtBUMON_SET(-1), mudtSIIRE_SET(-1), mudtMAKER_SET(-1), mudtKISETU_SET(-1)
        mintTENPO_Free_MAX = 0 : mintBUMON_Free_MAX = 0 : mintSIIRE_Free_MAX = 0 : mintMAKER_Free_MAX = 0 : mintKISETU_Free_MAX = 0
        mblnTenpoFree = False : mblnBumonFree = False : mblnSiireFree = False : mblnMakerFree = False : mblnKisetuFree = False
        gdtbOutTableM = New DataTable
        gdtbOutTableT = New DataTable
        gintRowCoM = 0
        gintRowCoT = 0
    End Sub

    ''' <summary>
    ''' Runs the query and returns when it is done. With gblnFrmDisp the form shows itself modally
    ''' (a small waiting notice) while it works and closes by itself.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        If gblnFrmDisp Then
            mtmrGo.Start()
            Return MyBase.ShowDialog()
        End If
        subデータ取得()
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' Works once the form is up (Shown is raised for the first show only, and the form is shown
    ''' for every fetch).
    ''' </summary>
    Private Sub mtmrGo_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmrGo.Tick
        mtmrGo.Stop()
        Refresh()
        subデータ取得()
        ' Ends the modal loop; Mono ignores Close while another modal form is still the active one.
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Fills gdtbOutTableM with the lines (live ones, with gblnSIIRE_ERR the error ones too) in the
    ''' order of intOrderBy then slip and line, and gdtbOutTableT with the slip totals keyed as the
    ''' report finds them.
    ''' </summary>
    Private Sub subデータ取得()
        If gblnGeT明細 Then
            Dim strOrder As String = String.Concat(Enumerable.Range(0, mstrCol基本.Length).Where(Function(n) gPara基本(n).intOrderBy > 0).OrderBy(Function(n) gPara基本(n).intOrderBy).Select(Function(n) mstrCol基本(n) & ", "))
            gdtbOutTableM = fncFill(True, " AND DELDATE IN (0, :DELDATE) ORDER BY " & strOrder & "SEQ, GYO", "DELDATE", If(gblnSIIRE_ERR, 99999999, 0))
            gintRowCoM = gdtbOutTableM.Rows.Count
        End If
        If gblnGet合計 Then
            gdtbOutTableT = fncFill(False, "")
            gintRowCoT = gdtbOutTableT.Rows.Count
            gdtbOutTableT.PrimaryKey = Split("KAISYA,S_DATE,TENPO,KUBN,SIIRE,SEQ,DDATE,DENP", ",").Select(Function(s) gdtbOutTableT.Columns(s)).ToArray
        End If
    End Sub

    ''' <summary>
    ''' Reads SIIREMON_M (blnM) or SIIREMON_T: the chosen columns of the company, each free
    ''' selection (IN) or range (BETWEEN) on a column the table has, then strTail with its parameters
    ''' (name, value pairs).
    ''' </summary>
    Private Function fncFill(ByVal blnM As Boolean, ByVal strTail As String, ByVal ParamArray objPara() As Object) As DataTable
        Dim strCol() As String = If(blnM, mstrColM, mstrColT)
        Dim udt取得() As udtPara取得 = If(blnM, gPara取得M, gPara取得T)
        Dim strSQL As String = "SELECT " & String.Join(", ", strCol.Where(Function(s, n) s <> "" AndAlso udt取得(n).blnGetFlag)) & " FROM SIIREMON_" & If(blnM, "M", "T") & " WHERE KAISYA = :KAISYA"
        Dim lstPara As New List(Of Object) From {"KAISYA", gintIni会社}
        For intN As Integer = 0 To mstrCol基本.Length - 1
            Dim strW As String = mstrCol基本(intN)
            If strW = "" OrElse Not (blnM OrElse mstrColT.Contains(strW)) Then Continue For
            Dim blnFree As Boolean = False
            Dim intCd() As Integer = Nothing
            Dim intMax As Integer
            Select Case intN
                Case 3 : blnFree = mblnTenpoFree : intCd = mudtTENPO_SET : intMax = mintTENPO_Free_MAX
                Case 6 : blnFree = mblnBumonFree : intCd = mudtBUMON_SET : intMax = mintBUMON_Free_MAX
                Case 7 : blnFree = mblnSiireFree : intCd = mudtSIIRE_SET : intMax = mintSIIRE_Free_MAX
                Case 8 : blnFree = mblnMakerFree : intCd = mudtMAKER_SET : intMax = mintMAKER_Free_MAX
                Case 29 : blnFree = mblnKisetuFree : intCd = mudtKISETU_SET : intMax = mintKISETU_Free_MAX
            End Select
            If blnFree Then
                ' NULL matches nothing, so no code chosen gives no rows.
                strSQL &= " AND " & strW & " IN (NULL"
                For intI As Integer = 0 To intMax - 1
                    strSQL &= ", :C" & intN & "_" & intI
                    lstPara.AddRange({"C" & intN & "_" & intI, intCd(intI)})
                Next
                strSQL &= ")"
            ElseIf gPara基本(intN).blnWhereFlag Then
                strSQL &= " AND " & strW & " BETWEEN :F" & intN & " AND :T" & intN
                lstPara.AddRange({"F" & intN, gPara基本(intN).lngFrom, "T" & intN, gPara基本(intN).lngTo})
            End If
        Next
        lstPara.AddRange(objPara)
        Return gfncSelect(gcnnMate, strSQL & strTail, lstPara.ToArray)
    End Function
End Class
