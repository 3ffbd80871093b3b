''' <summary>
''' Runs the error report RptMT1080_Out, with its progress on this form's F-key panel, and by
''' gintPrintType shows it (1; F1 closes), prints it on the layout's printer or else the settings'
''' printer (2), or exports it as PDF to the file chosen in the save dialog (3).
''' </summary>
Public Class mFrmRptPrint
  Inherits Form

  Private WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
  Private mviwReport As New DataDynamics.ActiveReports.Viewer.Viewer

  Public Sub New()
    Text = "エラーリスト"
    StartPosition = FormStartPosition.CenterScreen
    KeyPreview = True
    ClientSize = New Size(1013, 713)
    mviwReport.SetBounds(0, 0, 1013, 612)
    CntFP.SetBounds(0, 613, 1012, 100)
    Controls.Add(mviwReport)
    Controls.Add(CntFP)
  End Sub

  Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
    Dim rpt As New RptMT1080_Out

    CntFP.mcntFP_Init()
    CntFP.mcntFPintF_FUNC(1) = True
    CntFP.mcntFPstrL_NAME(1) = "F1"
    CntFP.mcntFPstrB_NAME(1) = "終了"
    CntFP.cntsubFP_Disp(1)
    gcntFP = CntFP

    rpt.Run()
    Select Case gintPrintType
      Case 1
        mviwReport.Document = rpt.Document
      Case 2
        rpt.Document.Printer.PrinterName = If(gstrPrinterNm <> "", gstrPrinterNm, gstrIniプリンター)
        rpt.Document.Print(False, False)
        Close()
      Case 3
        Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
        pdf.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
        Close()
    End Select
  End Sub

  Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
    If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
      CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
    End If
  End Sub

  Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
    If e = 1 Then
      Close()
    End If
  End Sub

End Class
