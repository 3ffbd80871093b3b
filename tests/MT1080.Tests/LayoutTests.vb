''' <summary>F9 layout view, Shift+F9 layout change and Shift+F5 settings.</summary>
Public Class LayoutTests

  Private Shared Function Grid(ByVal f As Form) As DataGridView
    Return f.Controls.OfType(Of DataGridView)().First()
  End Function

  ''' <summary>
  ''' Finds the row whose first cell holds the item name.
  ''' </summary>
  Private Shared Function ItemRow(ByVal f As Form, ByVal item As String) As DataGridViewRow
    Return Grid(f).Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = item)
  End Function

  <Fact>
  Public Sub F9ShowsTheLayoutReadOnly()
    Dim frm = StartScreen()
    Dim cells As String() = Nothing, readOnly_ As Boolean
    ' Runs while F9's modal dialog is open: it reads the row, then F1 closes the dialog.
    Answer(Function(f)
             cells = ItemRow(f, "加入店").Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)).ToArray()
             readOnly_ = Grid(f).ReadOnly
             Press(f, Keys.F1)
             Return True
           End Function)
    Press(frm, Keys.F9)
    ' Column 015 is Row's index 14, the store.
    Assert.Equal({"加入店", "加入店舗", "0001", "015", "00001", "001", "0000", "0005"}, cells)
    Assert.True(readOnly_)
    frm.Close()
  End Sub

  <Fact>
  Public Sub ShiftF9SavesAColumnThatTheNextReadTakes()
    Dim frm = StartScreen()
    Answer(Function(f)
             ' Cell 3 is the column; 054 points the name at Row's index 53, which holds "-".
             ItemRow(f, "名前").Cells(3).Value = "054"
             Press(f, Keys.F12)
             Return True
           End Function)
    Press(frm, Keys.F9 Or Keys.Shift)
    Assert.Contains(",0001,054,", File.ReadAllText(LayoutFile, Text.Encoding.GetEncoding("Shift_JIS")))
    ImportTests.SearchAndRead(frm, ImportTests.CsvFile(ImportTests.Row(200, 9200, "三列目")))
    Assert.Equal("-", gudtKMF(1).mstrNM)
    frm.Close()
  End Sub

  <Fact>
  Public Sub ShiftF9RefusesAPartThatIsNotANumber()
    Dim frm = StartScreen()
    Dim before = File.ReadAllText(LayoutFile)
    Answer(Function(f)
             ItemRow(f, "名前").Cells(3).Value = "三"
             ' Posted so that the answer returns and is dequeued first; then the timer closes
             ' F12's message box, and F1 leaves the dialog without saving.
             f.BeginInvoke(Sub()
                             Press(f, Keys.F12)
                             Press(f, Keys.F1)
                           End Sub)
             Return True
           End Function)
    Press(frm, Keys.F9 Or Keys.Shift)
    Assert.Equal({"名前 の 列 は数字で入力してください。"}, Messages)
    Assert.Equal(before, File.ReadAllText(LayoutFile))
    frm.Close()
  End Sub

  <Fact>
  Public Sub ShiftF5SetsTheReadFolderOfTheDialogAndTheSettingsFile()
    Dim frm = StartScreen()
    ' The temp folder without a trailing "/".
    Dim folder = Path.GetTempPath().TrimEnd("/"c)
    Answer(Function(f)
             f.Controls.OfType(Of TextBox)().First().Text = folder
             Press(f, Keys.F12)
             Return True
           End Function, Cancel)
    Press(frm, Keys.F5 Or Keys.Shift)
    Press(frm, Keys.F11)
    Assert.Equal(folder, gobjCommDB.mstrCSV_Read_Path)
    frm.Close()
    Assert.Contains("<XmlCSV_READ_PATH>" & folder & "</XmlCSV_READ_PATH>", File.ReadAllText(SettingsFile))
  End Sub
End Class
