Option Strict On
Option Explicit On

'*******************************
'   帳票出力FORM（プレビュー・即印刷・ＰＤＦ）
'*******************************
''' <summary>
''' Runs RptSK0305_Out on gDBTableM and puts it out as gintPrintType says: 1 shows it in this form
''' until the user closes it, 2 prints it at once and 3 writes the PDF; 2 and 3 then close the form.
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    Private mViewer As New DataDynamics.ActiveReports.Viewer.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = gHeaderTitle
        Me.Size = New Size(1200, 900)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(mViewer)
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim rpt As RptSK0305_Out

        Call subPrintSEQ_Get()
        rpt = New RptSK0305_Out
        rpt.Run()

        Select Case gintPrintType
            Case 1 'プレビュー
                mViewer.Document = rpt.Document
            Case 2 '即印刷：画面定義のプリンター、なければ初期設定のプリンター
                rpt.Document.Printer.PrinterName = If(gstrPrinterNm <> "", gstrPrinterNm, gstrIniプリンター)
                rpt.Document.Print()
                Me.Close()
            Case 3 'PDF
                Call New DataDynamics.ActiveReports.Export.Pdf.PdfExport().Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Counts up the print number of this company and program in PRINTSEQ and takes the new value
    ''' into gobjCommDB.mintPrintSEQ_999, which the report prints in its page header.
    ''' </summary>
    Private Sub subPrintSEQ_Get()
        Dim cmd As New OracleCommand("UPDATE PRINTSEQ SET SEQ = SEQ + 1 WHERE KAISYA = :KAISYA AND PGMID = :PGMID", gobjCommDB.mcnnMate)
        cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
        cmd.Parameters.AddWithValue("PGMID", gstrPGMID)
        cmd.ExecuteNonQuery()

        gobjCommDB.mintPrintSEQ_999 = CInt(gfncSelect(gobjCommDB.mcnnMate, "SELECT SEQ FROM PRINTSEQ WHERE KAISYA = :KAISYA AND PGMID = :PGMID", "KAISYA", gintIni会社, "PGMID", gstrPGMID).Rows(0)("SEQ"))
    End Sub
End Class
