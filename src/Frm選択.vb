Option Strict On
Option Explicit On

'*******************************
'   自由選択フォーム共通（マスタのコードと名称の一覧からチェックで選ぶ）
'*******************************
Public MustInherit Class Frm選択
    Inherits Form

    Private mstrSQL As String
    ''' <summary>
    ''' CheckOnClick lets one click toggle an entry, and IntegralHeight False keeps the list at
    ''' exactly these bounds instead of shrinking it to whole rows.
    ''' </summary>
    Private lst選択 As New CheckedListBox With {.Bounds = New Rectangle(8, 8, 344, 380), .CheckOnClick = True, .IntegralHeight = False}
    ''' <summary>Codes of the list and their chosen state as last confirmed with OK.</summary>
    Private mintCd() As Integer = {}
    ''' <summary>
    ''' This array runs in step with mintCd, index for index. Both start empty, so OnVisibleChanged
    ''' and OK do nothing until subList_Read has filled them.
    ''' </summary>
    Private mblnSEL() As Boolean = {}

    ''' <summary>strSQL reads CD and NM of the company :KAISYA in list order.</summary>
    Protected Sub New(ByVal strTitle As String, ByVal strSQL As String)
        ' The SQL is only kept here. Nothing is read until subList_Read is called with a
        ' connection, so the list stays empty until then.
        mstrSQL = strSQL
        Text = strTitle
        ClientSize = New Size(360, 436)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Dim btn全選択 As New Button With {.Text = "全選択", .Bounds = New Rectangle(8, 396, 80, 32)}
        Dim btn全解除 As New Button With {.Text = "全解除", .Bounds = New Rectangle(92, 396, 80, 32)}
        Dim btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(188, 396, 80, 32)}
        ' Cancel closes the dialog through its DialogResult alone and leaves mblnSEL as it was.
        ' The next showing then brings back the last choice confirmed with OK.
        Dim btnCancel As New Button With {.Text = "キャンセル", .Bounds = New Rectangle(272, 396, 80, 32), .DialogResult = DialogResult.Cancel}
        AddHandler btn全選択.Click, Sub() subCheck_All(True)
        AddHandler btn全解除.Click, Sub() subCheck_All(False)
        AddHandler btnOK.Click, AddressOf btnOK_Click
        Controls.AddRange(New Control() {lst選択, btn全選択, btn全解除, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' Reads the master's codes and names into the list with every entry chosen (the start
    ''' state) and hands them on through subSET.
    ''' </summary>
    Public Sub subList_Read(ByVal cnn As OracleConnection)
        ' The :KAISYA parameter is bound to gintIni会社, so the list holds only the current
        ' company's rows.
        Dim dtb As DataTable = gfncSelect(cnn, mstrSQL, "KAISYA", gintIni会社)
        ' With zero rows, Count - 1 is -1, so both arrays become empty. subSET then receives empty
        ' arrays and the host sees no codes.
        ReDim mintCd(dtb.Rows.Count - 1), mblnSEL(dtb.Rows.Count - 1)
        lst選択.Items.Clear()
        For intI As Integer = 0 To dtb.Rows.Count - 1
            ' A CD that is null or not a whole number makes CInt throw, and the list is left half
            ' filled.
            mintCd(intI) = CInt(dtb.Rows(intI)("CD"))
            mblnSEL(intI) = True
            ' The item text is the code right-aligned in 10 characters, two spaces, then the name
            ' without trailing blanks. Code 12 with name "本店  " shows as "        12  本店". Item i
            ' always matches mintCd(i), and btnOK_Click and OnVisibleChanged rely on that.
            lst選択.Items.Add(mintCd(intI).ToString.PadLeft(10) & "  " & dtb.Rows(intI)("NM").ToString.TrimEnd, True)
        Next
        ' Handing the all-chosen state on at once lets the host use the codes even if the dialog
        ' is never opened.
        subSET(mintCd, mblnSEL)
    End Sub

    ''' <summary>
    ''' This changes only the checks on screen. The arrays stay as they are until OK is pressed.
    ''' </summary>
    Private Sub subCheck_All(ByVal blnChk As Boolean)
        For intI As Integer = 0 To lst選択.Items.Count - 1
            lst選択.SetItemChecked(intI, blnChk)
        Next
    End Sub

    ''' <summary>OK keeps the checks and hands them on.</summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The loop is bounded by mintCd, not by the list, and relies on the list holding the same
        ' entries in the same order.
        For intI As Integer = 0 To mintCd.Length - 1
            mblnSEL(intI) = lst選択.GetItemChecked(intI)
        Next
        ' Subclasses copy the values out of these arrays into their own fields. Those fields do
        ' not change when a later OK rewrites mblnSEL.
        subSET(mintCd, mblnSEL)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Shown or closed, the list shows the choice last kept with OK.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        ' This runs when the form is hidden as well as when it is shown. After Cancel, checks that
        ' were never confirmed are reset to mblnSEL. The reset happens before the base call, so
        ' VisibleChanged handlers see the restored state.
        For intI As Integer = 0 To mintCd.Length - 1
            lst選択.SetItemChecked(intI, mblnSEL(intI))
        Next
        MyBase.OnVisibleChanged(e)
    End Sub

    ''' <summary>Copies the codes and their chosen state into the arrays the host reads.</summary>
    Protected MustOverride Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)

    ''' <summary>
    ''' This builds a new udtSEL_SET array, one element per code. blnSEL must be at least as long as
    ''' intCd, or indexing throws.
    ''' </summary>
    Protected Shared Function fncSEL_SET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean) As udtSEL_SET()
        ' An empty intCd gives a bound of -1 and so an empty array.
        Dim udt(intCd.Length - 1) As udtSEL_SET
        For intI As Integer = 0 To intCd.Length - 1
            udt(intI).intCd = intCd(intI)
            udt(intI).blnSEL = blnSEL(intI)
        Next
        Return udt
    End Function
End Class

Public Structure udtSEL_SET
    Public blnSEL As Boolean
    Public intCd As Integer
End Structure

''' <summary>
''' This form keeps its own structure with the field blnTSEL, so it copies element by element
''' instead of using fncSEL_SET.
''' </summary>
Public Class Frm店舗選択
    Inherits Frm選択
    Public Structure udtTENPO_SET
        Public blnTSEL As Boolean
        Public intCd As Integer
    End Structure
    ''' <summary>
    ''' After every subSET this equals the length of mudtTENPO_SET, and it is 0 when the master has
    ''' no rows.
    ''' </summary>
    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtTENPO_SET

    Public Sub New()
        MyBase.New("店舗選択", "SELECT CD, NM FROM TENPO WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintTenpo_Max = intCd.Length
        ' ReDim without Preserve drops the previous choice before the new one is copied in.
        ReDim mudtTENPO_SET(mintTenpo_Max - 1)
        For intI As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(intI).intCd = intCd(intI)
            mudtTENPO_SET(intI).blnTSEL = blnSEL(intI)
        Next
    End Sub
End Class

Public Class Frm部門選択
    Inherits Frm選択
    Public Structure udtBUMON_SET
        Public blnBSEL As Boolean
        Public intCd As Integer
    End Structure
    ''' <summary>
    ''' After every subSET this equals the length of mudtBUMON_SET.
    ''' </summary>
    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtBUMON_SET

    Public Sub New()
        MyBase.New("部門選択", "SELECT CD, NM FROM BUMON WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintBumon_Max = intCd.Length
        ' The earlier contents are discarded. A bound of -1 leaves an empty array.
        ReDim mudtBUMON_SET(mintBumon_Max - 1)
        For intI As Integer = 0 To mintBumon_Max - 1
            mudtBUMON_SET(intI).intCd = intCd(intI)
            mudtBUMON_SET(intI).blnBSEL = blnSEL(intI)
        Next
    End Sub
End Class

Public Class Frm仕入選択
    Inherits Frm選択
    Public mintSiire_Max As Integer
    Public mudtSiire_SET() As udtSEL_SET

    Public Sub New()
        MyBase.New("仕入先選択", "SELECT CD, NM FROM SIIRE WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        ' The count and the array are set together, so the count always equals the array length.
        mintSiire_Max = intCd.Length
        mudtSiire_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class

Public Class Frmメーカー選択
    Inherits Frm選択
    Public mintmaker_Max As Integer
    Public mudtmaker_SET() As udtSEL_SET

    Public Sub New()
        MyBase.New("メーカー選択", "SELECT CD, NM FROM MAKER WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintmaker_Max = intCd.Length
        mudtmaker_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class

Public Class Frm季節選択
    Inherits Frm選択
    Public mintKisetu_Max As Integer
    Public mudtKISETU_SET() As udtSEL_SET

    Public Sub New()
        ' SUB is aliased as CD because subList_Read reads the column named CD. MAIN = 3 is the
        ' same kind that gfncその他名取得 treats as season.
        MyBase.New("季節選択", "SELECT SUB AS CD, NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = 3 ORDER BY SUB")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintKisetu_Max = intCd.Length
        mudtKISETU_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class
