Option Strict On
Option Explicit On

'*******************************
'   条件設定（画面定義ファイルの各項目を一覧で直して保存する）
'*******************************
Public Class FrmSK0305_設定
    Inherits Form

    Private mstrFile As String = gstrAPL_PATH + gFrmプリント範囲.mstr画面定義_File
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmSK0305.XmlData))
    ''' <summary>
    ''' The definition as read, boxed so its fields can be set by name (as ValueType, because VB
    ''' passes a copy of a boxed structure held As Object).
    ''' </summary>
    Private mobjXml As ValueType
    Private dgv設定 As New DataGridView With {.Bounds = New Rectangle(8, 8, 964, 584), .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False}

    ''' <summary>Reads the screen definition file into one row per XmlData field.</summary>
    Public Sub New()
        Text = gstrPGMID & " 条件設定"
        ClientSize = New Size(980, 640)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        dgv設定.Columns.Add("項目", "項目")
        dgv設定.Columns.Add("内容", "内容")
        dgv設定.Columns(0).ReadOnly = True
        dgv設定.Columns(0).Width = 150
        dgv設定.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Dim btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(800, 600, 80, 32)}
        Dim btnCancel As New Button With {.Text = "キャンセル", .Bounds = New Rectangle(892, 600, 80, 32), .DialogResult = DialogResult.Cancel}
        AddHandler btnOK.Click, AddressOf btnOK_Click
        Controls.AddRange(New Control() {dgv設定, btnOK, btnCancel})
        CancelButton = btnCancel

        Using objReader As New StreamReader(mstrFile, Shift_JIS)
            mobjXml = CType(serializer.Deserialize(objReader), ValueType)
        End Using
        For Each fld As Reflection.FieldInfo In GetType(mFrmSK0305.XmlData).GetFields
            dgv設定.Rows.Add(fld.Name, fld.GetValue(mobjXml))
        Next
    End Sub

    ''' <summary>Writes the rows back into the definition file, the way the host reads it.</summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        dgv設定.EndEdit()
        For Each dgr As DataGridViewRow In dgv設定.Rows
            GetType(mFrmSK0305.XmlData).GetField(CStr(dgr.Cells(0).Value)).SetValue(mobjXml, CStr(dgr.Cells(1).Value))
        Next
        Using objWriter As New StreamWriter(mstrFile, False, Shift_JIS)
            serializer.Serialize(objWriter, mobjXml)
        End Using
        DialogResult = DialogResult.OK
    End Sub
End Class
