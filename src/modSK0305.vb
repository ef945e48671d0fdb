Option Strict On
Option Explicit On

'*******************************
'   共通定義（定数・構造体・グローバル変数・名称取得）
'*******************************
Public Module modSK0305

#Region " 定数 "
    Public Const ConTitle As Integer = 0
    Public Const ConKey01 As Integer = 1
    Public Const ConKey02 As Integer = 2
    Public Const ConKey03 As Integer = 3
    Public Const ConKey04 As Integer = 4
    Public Const ConKey05 As Integer = 5
    Public Const ConKey06 As Integer = 6
    Public Const ConKey07 As Integer = 7
    Public Const ConKey08 As Integer = 8
    Public Const ConKey09 As Integer = 9
    Public Const ConKey10 As Integer = 10
    Public Const ConKey11 As Integer = 11
    Public Const ConKey12 As Integer = 12
    Public Const ConKey13 As Integer = 13
    Public Const ConKey14 As Integer = 14
    Public Const ConKey15 As Integer = 15
    Public Const ConKey16 As Integer = 16
    Public Const ConKey17 As Integer = 17
    Public Const ConKey18 As Integer = 18
    Public Const ConKey19 As Integer = 19
    Public Const ConKey20 As Integer = 20
    Public Const ConKey21 As Integer = 21
    Public Const ConKey22 As Integer = 22
    Public Const ConKey23 As Integer = 23
    Public Const ConKey24 As Integer = 24
    Public Const ConKey25 As Integer = 25
#End Region

#Region " 構造体 "
    '画面項目定義（画面定義ファイルの1行）
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボタンのグループ定義
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm7_Chk As Boolean
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
        Public mblnchkNm8_Chk As Boolean
    End Structure

    '帳票ヘッダー名称
    Public Structure udt帳票ヘッダー項目Data
        ''' <summary>
        ''' Each declaration holds eight names, so the structure has 32 header fields, all of type
        ''' String.
        ''' </summary>
        Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5, mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8 As String
        Public mstrHeaderNm9, mstrHeaderNm10, mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15, mstrHeaderNm16 As String
        Public mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20, mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24 As String
        Public mstrHeaderNm25, mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30, mstrHeaderNm31, mstrHeaderNm32 As String
    End Structure

    '起動パラメータ
    Public Structure udtCommandData
        Public mstrCommand As String
    End Structure
#End Region

#Region " 画面定義 "
    ''' <summary>
    ''' VB array bounds are upper indexes, so these arrays hold 24, 3, 4, 5 and 6 elements.
    ''' </summary>
    Public gudt項目Data(23) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
#End Region

#Region " グローバル変数 "
    ''' <summary>
    ''' mFrmRptPrint uses this ID with the company as the key of the PRINTSEQ row it counts up.
    ''' </summary>
    Public gstrPGMID As String = "SK0305"
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    Public gHeaderTitle As String = ""
    Public gstrName As String = ""

    '初期設定ファイルの値
    Public gintIni会社, gintIni店舗, gintIni端末, gintInt複数起動 As Integer
    Public gstrIni名称, gstrIni端末名称, gstrIniオラクル As String
    Public glngIni担当者 As Long
    Public gstrIniCSV_READ_PATH, gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH, gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH, gstrIniPDF_PATH, gstrIniLOG_PATH, gstrIniLOG As String
    Public gintIni端末Level, gintIni担当Level, gintIniメンテMode, gintIniSuperPassWord, gintIniPrintNo As Integer
    Public gblnIni実行chk As Boolean
    Public gintIni検索, gintIni処理店舗, gintIni週開始曜日, gintIni下代表示, gintIniTotalPage As Integer
    Public gstrIniプリンター As String

    'システム情報
    Public gint期首, gint締日 As Integer
    Public gstrSysADDR, gstrSysNM, gstrSysTel As String

    'その他名称の切替
    Public gintIniCYOUAI, gint数量少数桁, gintSyohnTenpoLock, gintColor_Select, gintSize_Select As Integer

    Public gintSTART_Date, gintSTART_Time As Integer
    Public gint処理タイプ As Integer
    '1:プレビュー 2:即印刷 3:PDF
    Public gintPrintType As Integer
    Public gintRbn1_Type, gintRbn2_Type, gintRbn3_Type As Integer
    ''' <summary>
    ''' When this is "", instant printing falls back to gstrIniプリンター.
    ''' </summary>
    Public gstrPrinterNm As String = ""

    Public gDBTableM As New DataTable
    Public gDBTableT As New DataTable
    Public gdtbSyohn_H As New DataTable
    Public gdtbKyaku_H As New DataTable
    'その他名称ワークテーブル（subGetSnameNM）
    Public gdtbSNAME_NM As New DataTable

    'レポートが進捗を表示するフッターパネル
    Public gcntFP As CntFP

    'ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Wheat
    Public gcolFＣＳＶ As Color = Color.Black
#End Region

#Region " オブジェクト "
    ''' <summary>
    ''' This is a connection of its own, separate from gobjCommDB.mcnnMate and from the field of the
    ''' same name in each clsMaster object.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' These plain clsMaster objects only supply fncName_Get. Each one needs its mcnnMate assigned
    ''' before use.
    ''' </summary>
    Public gobjTenpo As New clsMaster
    Public gobjBumon As New clsMaster
    Public gobjTanto As New clsMaster
    Public gobjKyaku As New clsMaster
    Public gobjSystm As New clsSystm
    Public gobjSyohn As New clsSyohn
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理
    ''' <summary>
    ''' Supplier and maker names are both looked up through this object, not through a dedicated
    ''' one.
    ''' </summary>
    Public gFrmMs_Get As New clsMaster
    Public gFrmモニター明細 As New Frmモニター明細
    Public gFrmプリント範囲 As New Frmプリント範囲
#End Region

#Region " 名称取得 "
    ''' <summary>
    ''' Runs a SELECT on cnn with its parameters (name, value pairs) and returns the rows.
    ''' </summary>
    Public Function gfncSelect(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
        ' A new table and command are created on every call, so no state carries over between
        ' queries.
        Dim dtb As New DataTable
        Dim cmd As New OracleCommand(strSQL, cnn)
        ' Parameters are read in pairs: with {"KAISYA", 1, "CD", 5}, intI is 0 and then 2. An odd
        ' count makes objPara(intI + 1) throw.
        For intI As Integer = 0 To objPara.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(objPara(intI)), objPara(intI + 1))
        Next
        ' When nothing matches, the table is empty rather than Nothing, and callers test
        ' Rows.Count.
        Call New OracleDataAdapter(cmd).Fill(dtb)
        Return dtb
    End Function

    Public Function FncTenpo_Nm_Get(ByVal intCd As Integer) As String
        ' The Integer code widens to the Long that fncName_Get takes.
        Return gobjTenpo.fncName_Get("TENPO", intCd)
    End Function

    '仕入先（帳合先も同じ）
    Public Function fncSIIRE_Nm_Get(ByVal intCd As Integer) As String
        Return gFrmMs_Get.fncName_Get("SIIRE", intCd)
    End Function

    Public Function fncMAKER_Nm_Get(ByVal intCd As Integer) As String
        Return gFrmMs_Get.fncName_Get("MAKER", intCd)
    End Function

    Public Function fncBUMON_Nm_Get(ByVal intCd As Integer) As String
        Return gobjBumon.fncName_Get("BUMON", intCd)
    End Function

    ''' <summary>
    ''' Loads the other names (season 3, size 6, colour 8) of the company into gdtbSNAME_NM.
    ''' </summary>
    Public Sub subGetSnameNM()
        ' All three kinds are loaded in one query, so later look-ups scan memory instead of the
        ' database.
        gdtbSNAME_NM = gfncSelect(gobjSNAME.mcnnMate, "SELECT MAIN, SUB, NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN IN (3, 6, 8)", "KAISYA", gintIni会社)
    End Sub

    ''' <summary>
    ''' Other name of a kind (3 season, 6 size, 8 colour) and code from the work table; "" when none.
    ''' </summary>
    Public Function gfncその他名取得(ByVal intMain As Integer, ByVal lngSub As Long) As String
        ' The scan is linear and the first match wins. A null MAIN or SUB makes CInt or CLng
        ' throw.
        For Each dtr As DataRow In gdtbSNAME_NM.Rows
            If CInt(dtr("MAIN")) = intMain AndAlso CLng(dtr("SUB")) = lngSub Then
                Return dtr("NM").ToString.TrimEnd
            End If
        Next
        ' "" is also returned for kinds other than 3, 6 and 8, because only those are loaded.
        Return ""
    End Function
#End Region

End Module
