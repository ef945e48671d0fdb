Option Strict On
Option Explicit On

'*******************************
'   ヘッダーパネル（タイトル・会社・バージョン・店舗・端末・担当者・プリンター）
'*******************************
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Header texts: 0 title, 1 company, 2 version, 3/4 store, 5/6 terminal, 7/8 operator (label
    ''' and number), 9/10 spare, 11 printer. mcntHP_Disp shows them.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private mlblHP(11) As Label

    Public Sub New()
        Dim intX() As Integer = {12, 16, 920, 380, 450, 520, 590, 660, 720, 600, 700, 800}
        Height = 76
        TabStop = False
        BackColor = Color.MidnightBlue
        ForeColor = Color.White
        For intI As Integer = 0 To 11
            mlblHP(intI) = New Label With {.AutoSize = True, .Location = New Point(intX(intI), If(intI = 0 OrElse intI = 2, 10, 50))}
            Controls.Add(mlblHP(intI))
        Next
        mlblHP(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
    End Sub

    ''' <summary>Clears every header text.</summary>
    Public Sub mcntHP_Init()
        For intI As Integer = 0 To 11
            mcntHP_NAME(intI) = ""
        Next
        mcntHP_Disp()
    End Sub

    ''' <summary>Shows mcntHP_NAME in the header labels.</summary>
    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            mlblHP(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class

'*******************************
'   フッターパネル（メッセージ行・プログレスバー・ファンクションキー24個）
'*******************************
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' Slots 1..12 are F1..F12, 13..24 Shift+F1..F12: enabled flag, key label, button name and
    ''' colours, shown by cntsubFP_Disp(1).
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    ''' <summary>Message line, shown by cntsubFP_Disp(5).</summary>
    Public mcntFPstrMsg As String
    ''' <summary>Progress bar maximum (0) and value (1), shown by cntsubFP_Disp(6).</summary>
    Public mcntFPintPbar(1) As Integer

    Private mlblMsg As New Label With {.Bounds = New Rectangle(8, 4, 856, 22), .BorderStyle = BorderStyle.Fixed3D, .BackColor = Color.White, .ForeColor = Color.Navy, .TextAlign = ContentAlignment.MiddleLeft}
    Private mpbrFP As New ProgressBar With {.Bounds = New Rectangle(872, 6, 136, 18)}
    Private mbtnFP(24) As btnFkey

    Public Sub New()
        Height = 124
        TabStop = False
        Controls.Add(mlblMsg)
        Controls.Add(mpbrFP)
        For intI As Integer = 1 To 24
            mbtnFP(intI) = New btnFkey With {.Tag = intI, .Bounds = New Rectangle(8 + ((intI - 1) Mod 12) * 84, 30 + ((intI - 1) \ 12) * 46, 80, 42)}
            AddHandler mbtnFP(intI).Click, AddressOf btnFkey_Click
            Controls.Add(mbtnFP(intI))
        Next
    End Sub

    ''' <summary>Puts every slot, the message and the progress bar back to empty.</summary>
    Public Sub mcntFP_Init()
        For intI As Integer = 0 To 24
            mcntFPintF_FUNC(intI) = False
            mcntFPstrL_NAME(intI) = ""
            mcntFPstrB_NAME(intI) = ""
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
        cntsubFP_Disp(1)
        cntsubFP_Disp(5)
        cntsubFP_Disp(6)
    End Sub

    ''' <summary>Shows the keys (1), the message line (5) or the progress bar (6).</summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 1
                For intI As Integer = 1 To 24
                    mbtnFP(intI).Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                    mbtnFP(intI).BackColor = mcntFPcolBColor(intI)
                    mbtnFP(intI).ForeColor = mcntFPcolFColor(intI)
                    mbtnFP(intI).Enabled = mcntFPintF_FUNC(intI)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
            Case 6
                mpbrFP.Maximum = mcntFPintPbar(0)
                mpbrFP.Value = mcntFPintPbar(1)
        End Select
    End Sub

    ''' <summary>A footer button click is its key on the range screen.</summary>
    Private Sub btnFkey_Click(ByVal sender As Object, ByVal e As EventArgs)
        CType(FindForm(), Frmプリント範囲).subFkey_Go(CInt(CType(sender, Control).Tag))
    End Sub

    ''' <summary>A footer button that never takes the focus, so a click leaves the entry box as it is.</summary>
    Private Class btnFkey
        Inherits Button
        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
        End Sub
    End Class
End Class
