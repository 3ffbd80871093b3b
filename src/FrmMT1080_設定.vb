''' <summary>
''' The settings of this screen's files: the CSV read and write folders and whether each dialog
''' starts in the last folder used, the PDF folder, the printer and the one-page report flag. F12
''' stores them in the globals and the settings (written at exit); F1 closes without a change.
''' </summary>
Public Class FrmMT1080_設定
  Inherits Form

  Private WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
  Private mtxtREAD_PATH As New TextBox
  Private mchkREAD_Last As New CheckBox
  Private mtxtWRITE_PATH As New TextBox
  Private mchkWRITE_Last As New CheckBox
  Private mtxtPDF_PATH As New TextBox
  Private mtxtPrinter As New TextBox
  Private mchkTotalPage As New CheckBox

  Public Sub New()
    ' The key panel: Load turns on only F1 and F12, and its cntFkey_Down event, raised by a button
    ' click or by this form's KeyDown, arrives in CntFP_cntFkey_Down.
    Dim ctlItem() As Control = {mtxtREAD_PATH, mchkREAD_Last, mtxtWRITE_PATH, mchkWRITE_Last, mtxtPDF_PATH, mtxtPrinter, mchkTotalPage}
    Dim strCaption() As String = {"CSV読込フォルダ", "前回の読込フォルダから", "CSV書出フォルダ", "前回の書出フォルダから",
                                  "PDFフォルダ", "プリンター", "頁を出さず総頁を印字"}
    Text = "顧客ＣＳＶ取込 設定"
    StartPosition = FormStartPosition.CenterScreen
    KeyPreview = True
    ClientSize = New Size(1013, 400)
    Font = New Font("MS UI Gothic", 12.0!)
    For i As Integer = 0 To ctlItem.Length - 1
      Dim lblItem As New Label
      lblItem.Text = strCaption(i)
      ' Rows are 36 pixels apart from y = 20, so the seventh row (i = 6) sits at y = 236, clear of
      ' the key panel at y = 300.
      lblItem.SetBounds(20, 20 + i * 36, 220, 24)
      ctlItem(i).SetBounds(240, 20 + i * 36, 740, 24)
      Controls.Add(lblItem)
      Controls.Add(ctlItem(i))
    Next
    CntFP.SetBounds(0, 300, 1012, 100)
    Controls.Add(CntFP)
  End Sub

  Private Sub FrmMT1080_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    mtxtREAD_PATH.Text = gstrIniCSV_READ_PATH
    ' Only a stored 1 checks the box; 0 or any other value shows it unchecked.
    mchkREAD_Last.Checked = gintIniCSV_READ_Last = 1
    mtxtWRITE_PATH.Text = gstrIniCSV_WRITE_PATH
    mchkWRITE_Last.Checked = gintIniCSV_WRITE_Last = 1
    mtxtPDF_PATH.Text = gstrIniPDF_PATH
    mtxtPrinter.Text = gstrIniプリンター
    mchkTotalPage.Checked = gintIniTotalPage = 1

    CntFP.mcntFP_Init()
    CntFP.mcntFPintF_FUNC(1) = True
    CntFP.mcntFPstrL_NAME(1) = "F1"
    CntFP.mcntFPstrB_NAME(1) = "終了"
    CntFP.mcntFPintF_FUNC(12) = True
    CntFP.mcntFPstrL_NAME(12) = "F12"
    CntFP.mcntFPstrB_NAME(12) = "登録"
    CntFP.cntsubFP_Disp(1)
  End Sub

  Private Sub FrmMT1080_設定_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
    If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
      ' F1 to F12 become 1 to 12; for example, F12 gives Keys.F12 - Keys.F1 + 1 = 12. The panel
      ' raises its event only for the keys that Load turned on.
      CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
    End If
  End Sub

  Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
    If e = 12 Then
      ' The globals are set first, so the rest of the screen sees the new values at once.
      gstrIniCSV_READ_PATH = mtxtREAD_PATH.Text
      gintIniCSV_READ_Last = If(mchkREAD_Last.Checked, 1, 0)
      gstrIniCSV_WRITE_PATH = mtxtWRITE_PATH.Text
      gintIniCSV_WRITE_Last = If(mchkWRITE_Last.Checked, 1, 0)
      gstrIniPDF_PATH = mtxtPDF_PATH.Text
      gstrIniプリンター = mtxtPrinter.Text
      gintIniTotalPage = If(mchkTotalPage.Checked, 1, 0)
      ' Xml初期設定 is a structure field of gobjCommDB, so these assignments change it in place. Its
      ' fields are strings, so each integer flag is stored as "1" or "0".
      gobjCommDB.Xml初期設定.XmlCSV_READ_PATH = gstrIniCSV_READ_PATH
      gobjCommDB.Xml初期設定.XmlCSV_READ_Last = gintIniCSV_READ_Last
      gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH = gstrIniCSV_WRITE_PATH
      gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last = gintIniCSV_WRITE_Last
      gobjCommDB.Xml初期設定.XmlPDF_PATH = gstrIniPDF_PATH
      gobjCommDB.Xml初期設定.Xmlプリンター = gstrIniプリンター
      gobjCommDB.Xml初期設定.XmlTotalPage = gintIniTotalPage
    End If
    ' F1 closes with nothing stored; F12 closes only after storing, with no check of the folders
    ' typed.
    If e = 1 Or e = 12 Then
      Close()
    End If
  End Sub

End Class
