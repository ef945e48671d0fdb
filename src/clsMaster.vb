Option Strict On
Option Explicit On

'*******************************
'   マスタクラス（店舗・部門・担当者・得意先 は接続だけを持つ）
'*******************************
Public Class clsMaster
    ''' <summary>
    ''' This connection is Nothing until it is assigned, and nothing in the class opens it. It must
    ''' be set and open before any look-up.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

    ''' <summary>
    ''' Name of a code in a master table of the company; "" when there is none.
    ''' </summary>
    Public Function fncName_Get(ByVal strTable As String, ByVal lngCd As Long) As String
        ' The table name is joined into the SQL text, while the company and code are bound as
        ' parameters. strTable must name a table with KAISYA, CD and NM columns. The company
        ' always comes from gintIni会社.
        Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT NM FROM " & strTable & " WHERE KAISYA = :KAISYA AND CD = :CD", "KAISYA", gintIni会社, "CD", lngCd)
        If dtb.Rows.Count = 0 Then
            Return ""
        End If
        ' Only the first row is used, with trailing blanks removed from the name.
        Return dtb.Rows(0)("NM").ToString.TrimEnd
    End Function
End Class

'*******************************
'   システムマスタ
'*******************************
Public Class clsSystm
    Inherits clsMaster

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
        Public mstrADDR1 As String
        Public mstrADDR2 As String
        Public mstrNM As String
        Public mstrTEL As String
    End Structure

    ''' <summary>
    ''' This array has a single element, and every method uses index 0. mintKAISYA must be set on it
    ''' before fncシステム_get is called.
    ''' </summary>
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ' ReDim builds a new element, so mintKAISYA and the other numbers fall back to 0. The
        ' strings are then set to "" rather than left as Nothing.
        ReDim mudtSYSTM(0)
        With mudtSYSTM(0)
            .mstrADDR1 = ""
            .mstrADDR2 = ""
            .mstrNM = ""
            .mstrTEL = ""
        End With
    End Sub

    ''' <summary>
    ''' Reads the system row of mudtSYSTM(0).mintKAISYA; False when there is none.
    ''' </summary>
    Public Function fncシステム_get() As Boolean
        ' The key comes from mudtSYSTM(0).mintKAISYA, not from gintIni会社, so a cleared element
        ' looks up company 0.
        Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT HAJIME, SIME, ADDR1, ADDR2, NM, TEL FROM SYSTM WHERE KAISYA = :KAISYA", "KAISYA", mudtSYSTM(0).mintKAISYA)
        If dtb.Rows.Count = 0 Then
            Return False
        End If
        With mudtSYSTM(0)
            ' A null HAJIME or SIME makes CInt throw, and the fields assigned so far keep their
            ' new values.
            .mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
            .mintSIME = CInt(dtb.Rows(0)("SIME"))
            ' ADDR1, ADDR2 and TEL are kept with any trailing blanks; only NM is trimmed.
            .mstrADDR1 = dtb.Rows(0)("ADDR1").ToString
            .mstrADDR2 = dtb.Rows(0)("ADDR2").ToString
            .mstrNM = dtb.Rows(0)("NM").ToString.TrimEnd
            .mstrTEL = dtb.Rows(0)("TEL").ToString
        End With
        Return True
    End Function
End Class

'*******************************
'   その他名称マスタ
'*******************************
Public Class clsSNAME
    Inherits clsMaster

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mstrNM As String
    End Structure

    Public mudtSNAME(0) As udtSNAME

    ''' <summary>
    ''' Reads the entry of mudtSNAME(0)'s company, MAIN and SUB; False when there is none.
    ''' </summary>
    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            ' All three keys are read from element 0. When no row is found, mdecVALUE1 and mstrNM
            ' keep their previous values.
            Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT VALUE1, NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB", "KAISYA", .mintKAISYA, "MAIN", .mintMAIN, "SUB", .mlngSUB)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            .mdecVALUE1 = CDec(dtb.Rows(0)("VALUE1"))
            .mstrNM = dtb.Rows(0)("NM").ToString.TrimEnd
        End With
        Return True
    End Function
End Class

'*******************************
'   商品マスタ
'*******************************
Public Class clsSyohn
    Inherits clsMaster

    Public Structure udtSYOHN
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mstrNM As String
    End Structure

    Public mudtSYOHN(0) As udtSYOHN
    ''' <summary>
    ''' 1: products are held per store, so the look-up is by store; 0: store 0 holds them all.
    ''' </summary>
    Public mintSyohnTenpoLock As Integer

    Public Function fnc商品_get() As Boolean
        With mudtSYOHN(0)
            ' Any lock value other than 1 looks up store 0. For example, lock 1 with mintTENPO 5
            ' searches TENPO 5, while lock 0 with mintTENPO 5 searches TENPO 0.
            Dim intTenpo As Integer = If(mintSyohnTenpoLock = 1, .mintTENPO, 0)
            Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT NM FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD", "KAISYA", .mintKAISYA, "TENPO", intTenpo, "CD", .mlngCD)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            .mstrNM = dtb.Rows(0)("NM").ToString.TrimEnd
        End With
        Return True
    End Function
End Class

'*******************************
'   日付管理
'*******************************
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class
