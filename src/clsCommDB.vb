Option Strict On
Option Explicit On

'*******************************
'   共通処理（初期設定・DB接続・メッセージ・CSV書出）
'*******************************
Public Class clsCommDB

    ''' <summary>
    ''' The init settings file: every field is a String element of the same name.
    ''' </summary>
    Public Structure udtXml初期設定
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public Xml下代表示 As String
        Public XmlTotalPage As String
    End Structure

    Public Const INI_File As String = "\INI\初期設定.xml"

    Public mstrPATH As String = ""
    Public Xml初期設定 As udtXml初期設定
    Public mcnnMate As New OracleConnection

    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""
    Public mintPrintSEQ_999 As Integer

    'CSV・PDF書出ダイアログ
    Public mstrCSV_Write_Title As String = ""
    Public mstrCSV_Write_Path As String = ""
    Public mstrCSV_Write_Name As String = ""
    Public mstrCSV_Write_Filter As String = ""
    Public mstrCSV_Write_Filter_Chk As String = ""
    Public mstrCSV_Write_File_Name As String = ""
    '0:選択 1:キャンセル 2:使用中 それ以外:書出不能
    Public mintCSV_Write_Status As Integer

    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(udtXml初期設定))

    ''' <summary>
    ''' Reads the init settings file; False when it is missing or unreadable.
    ''' </summary>
    Public Function pfc共通開始(ByVal objForm As Form) As Boolean
        Try
            Using objReader As New StreamReader(mstrPATH + INI_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(objReader), udtXml初期設定)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the init settings back to the file.
    ''' </summary>
    Public Sub psb共通終了()
        Using objWriter As New StreamWriter(mstrPATH + INI_File, False, Shift_JIS)
            serializer.Serialize(objWriter, Xml初期設定)
        End Using
    End Sub

    ''' <summary>
    ''' Opens mcnnMate with the connection setting; False when it can't.
    ''' </summary>
    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Date (yyyymmdd) and time (hhmmss) from the database clock.
    ''' </summary>
    Public Sub pfcGetSysdate()
        Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') AS SDATE, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') AS STIME FROM DUAL")
        mintSYSDATE = CInt(dtb.Rows(0)("SDATE"))
        mintSYSDATE_Time = CInt(dtb.Rows(0)("STIME"))
    End Sub

    ''' <summary>
    ''' Reads messages intFrom..intTo into mstrMsg_1, one line each; False when none is found.
    ''' </summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Dim dtb As DataTable = gfncSelect(mcnnMate, "SELECT MSG FROM MESSAGE WHERE NO BETWEEN :MSGFROM AND :MSGTO ORDER BY NO", "MSGFROM", intFrom, "MSGTO", intTo)
        mstrMsg_1 = ""
        For Each dtr As DataRow In dtb.Rows
            If mstrMsg_1 <> "" Then mstrMsg_1 += vbNewLine
            mstrMsg_1 += dtr("MSG").ToString.TrimEnd
        Next
        Return dtb.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Shows the save dialog and sets the chosen file, its folder and the status.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Using dlg As New SaveFileDialog
            dlg.Title = mstrCSV_Write_Title
            dlg.InitialDirectory = mstrCSV_Write_Path
            dlg.FileName = mstrCSV_Write_Name
            dlg.Filter = mstrCSV_Write_Filter
            dlg.OverwritePrompt = False
            If fncShowDialog(dlg) <> DialogResult.OK Then
                mintCSV_Write_Status = 1
                Exit Sub
            End If
            mstrCSV_Write_File_Name = dlg.FileName
        End Using
        If Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
            mstrCSV_Write_File_Name += mstrCSV_Write_Filter_Chk.ToLower
        End If
        mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
        Try
            Using New FileStream(mstrCSV_Write_File_Name, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
            End Using
            mintCSV_Write_Status = 0
        Catch ex As IOException When File.Exists(mstrCSV_Write_File_Name)
            mintCSV_Write_Status = 2
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    Protected Overridable Function fncShowDialog(ByVal dlg As SaveFileDialog) As DialogResult
        Return dlg.ShowDialog()
    End Function

    ''' <summary>
    ''' Writes one line to the chosen file (Shift_JIS); blnAppend False starts the file anew.
    ''' </summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            Using objWriter As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                objWriter.WriteLine(strData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
