Imports System.IO
Imports System.Reflection

''' <summary>
''' The layout of the screen, one row per item: its name and its parts (flag, column, check,
''' numeric, zero, byte). Read-only (F9) it shows the layout that the screen read. Otherwise
''' (Shift+F9) it edits mXml画面定義, and F12 saves it to the screen's layout file and sets gblnSetFlag.
''' F1 closes.
''' </summary>
Public Class FrmMT1080_変更
  Inherits Form

  Public mXml画面定義 As New mFrmMT1080.XmlData
  Public gblnRead_only As Boolean
  Public gblnSetFlag As Boolean

  Private WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
  Private mdgvItem As New DataGridView
  Private mfrmMain As mFrmMT1080
  ' The layout fields that hold an item: all but the part names, the report header and the printer.
  Private mfldItem() As FieldInfo = GetType(mFrmMT1080.XmlData).GetFields().Where(
    Function(f) f.Name <> "Xml名称" AndAlso f.Name <> "Xml帳票ヘッダーA" AndAlso f.Name <> "Xmlプリンター").ToArray()

  Public Sub New()
    Text = "顧客ＣＳＶ取込 定義"
    StartPosition = FormStartPosition.CenterScreen
    KeyPreview = True
    ClientSize = New Size(1013, 713)
    mdgvItem.SetBounds(0, 0, 1013, 612)
    mdgvItem.AllowUserToAddRows = False
    mdgvItem.AllowUserToDeleteRows = False
    For Each strHead As String In {"項目", "名称", "フラグ", "列", "チェック", "数値", "ゼロ", "バイト"}
      mdgvItem.Columns.Add(strHead, strHead)
    Next
    mdgvItem.Columns(0).ReadOnly = True
    CntFP.SetBounds(0, 613, 1012, 100)
    Controls.Add(mdgvItem)
    Controls.Add(CntFP)
  End Sub

  Private Sub FrmMT1080_変更_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    mfrmMain = Application.OpenForms.OfType(Of mFrmMT1080)().First()
    If gblnRead_only Then
      mXml画面定義 = mfrmMain.mXml画面定義
    End If
    mdgvItem.ReadOnly = gblnRead_only
    For Each fld As FieldInfo In mfldItem
      Dim strPart() As String = Split(fld.GetValue(mXml画面定義), ",")
      mdgvItem.Rows.Add(fld.Name.Substring(3), strPart(1).Trim, strPart(2), strPart(3), strPart(4), strPart(5), strPart(6), strPart(7))
    Next

    CntFP.mcntFP_Init()
    CntFP.mcntFPintF_FUNC(1) = True
    CntFP.mcntFPstrL_NAME(1) = "F1"
    CntFP.mcntFPstrB_NAME(1) = "終了"
    CntFP.mcntFPintF_FUNC(12) = Not gblnRead_only
    CntFP.mcntFPstrL_NAME(12) = "F12"
    CntFP.mcntFPstrB_NAME(12) = "登録"
    CntFP.cntsubFP_Disp(1)
  End Sub

  Private Sub FrmMT1080_変更_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
    If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
      CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
    End If
  End Sub

  Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
    Select Case e
      Case 1
        Close()
      Case 12
        If FncXml_Set() Then
          Using Ws As New StreamWriter(mfrmMain.mstrXml画面定義_File, False, mfrmMain.Shift_JIS)
            mfrmMain.serializer.Serialize(Ws, mXml画面定義)
          End Using
          gblnSetFlag = True
          Close()
        End If
    End Select
  End Sub

  ' Puts the rows back into mXml画面定義; False, with a message, when a part 2 to 7 is not a whole number.
  Private Function FncXml_Set() As Boolean
    ' A ValueType, not an Object: Visual Basic hands an Object that holds a structure on as a copy.
    Dim objXml As ValueType = mXml画面定義
    Dim intDummy As Integer
    mdgvItem.EndEdit()
    For intRow As Integer = 0 To mfldItem.Length - 1
      Dim strPart() As String = Split(mfldItem(intRow).GetValue(objXml), ",")
      For intPart As Integer = 1 To 7
        strPart(intPart) = Convert.ToString(mdgvItem.Rows(intRow).Cells(intPart).Value)
        If intPart >= 2 AndAlso Not Integer.TryParse(strPart(intPart), intDummy) Then
          MsgBox(mdgvItem.Rows(intRow).Cells(0).Value & " の " & mdgvItem.Columns(intPart).HeaderText & " は数字で入力してください。")
          Return False
        End If
      Next
      mfldItem(intRow).SetValue(objXml, Join(strPart, ","))
    Next
    mXml画面定義 = CType(objXml, mFrmMT1080.XmlData)
    Return True
  End Function

End Class
