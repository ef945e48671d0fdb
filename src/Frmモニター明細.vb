Option Strict On
Option Explicit On

' SHELL (issue "Data fetch" fills it): compile-only members the first commit uses.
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

    Public Sub subPara_new()
    End Sub
End Class
