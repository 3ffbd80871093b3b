''' <summary>Start, staff (Shift+F1), the F-key panel, F3 and F1.</summary>
Public Class StartTests

  ''' <summary>
  ''' Builds a dialog reply that selects the ListView item whose text equals code and then presses
  ''' Enter.
  ''' </summary>
  Private Shared Function Pick(ByVal code As Integer) As Func(Of Form, Boolean)
    Return Function(f)
             f.Controls.OfType(Of ListView)().First().Items.Cast(Of ListViewItem)().First(Function(i) i.Text = code.ToString).Selected = True
             Press(f, Keys.Enter)
             Return True
           End Function
  End Function

  ''' <summary>
  ''' Builds a dialog reply that types the text into the first TextBox and then presses Enter.
  ''' </summary>
  Private Shared Function PassWord(ByVal text As String) As Func(Of Form, Boolean)
    Return Function(f)
             f.Controls.OfType(Of TextBox)().First().Text = text
             Press(f, Keys.Enter)
             Return True
           End Function
  End Function

  <Fact>
  Public Sub StartShowsStaffLoadsMastersAndWritesDefaultLayout()
    Dim frm = StartScreen()
    Dim hp = Ctl(Of cntHaedPanel.cntHeadPanel)(frm, "CntHP")
    Assert.Equal("顧客ＣＳＶ取込  処理", hp.mcntHP_NAME(0))
    Assert.Equal("山田太郎", hp.mcntHP_NAME(9))
    ' Both stores are loaded, with CD values 1 and 2.
    Assert.Equal({1, 2}, gdtbTenpo.Rows.Cast(Of Data.DataRow)().Select(Function(r) CInt(r("CD"))).OrderBy(Function(c) c))
    Assert.Equal(2, gdtbTanto.Rows.Count)
    ' Find takes two key values here, so gdtbSname has a two-column primary key.
    Assert.NotNull(gdtbSname.Rows.Find({91, 1}))
    Assert.True(File.Exists(LayoutFile))
    Assert.True(Ctl(Of cntFkeyPanel.cntFkeyPanel)(frm, "CntFP").mcntFPintF_FUNC(11))
    frm.Close()
  End Sub

  <Fact>
  Public Sub UnknownStaffAtStartOpensThePicker()
    ' The reply is queued before start because staff 99 is unknown and the picker opens during
    ' StartScreen. Picking 1 also sets glngIni担当者.
    Answer(Pick(1))
    Dim frm = StartScreen(99)
    Assert.Equal("山田太郎", Ctl(Of cntHaedPanel.cntHeadPanel)(frm, "CntHP").mcntHP_NAME(9))
    Assert.Equal(1, glngIni担当者)
    frm.Close()
  End Sub

  <Fact>
  Public Sub ShiftF1ChangesStaffAfterPasswordAndF1SavesIt()
    Dim frm = StartScreen()
    ' The four replies are used in order. First, staff 2 with password "1" is refused and shows
    ' the message checked below. Then staff 2 is picked again with "1234" and accepted.
    Answer(Pick(2), PassWord("1"), Pick(2), PassWord("1234"))
    Press(frm, Keys.F1 Or Keys.Shift)
    Assert.Equal({"パスワードが違います。担当者入力できません"}, Messages)
    Assert.Equal("佐藤花子", Ctl(Of cntHaedPanel.cntHeadPanel)(frm, "CntHP").mcntHP_NAME(9))
    ' The connection is captured before F1 so the test can check afterwards that F1 closed it.
    Dim cnn = gobjCommDB.mcnnMate
    Press(frm, Keys.F1)
    Assert.Equal(ConnectionState.Closed, cnn.State)
    Dim xml = File.ReadAllText(SettingsFile)
    ' The staff code is saved zero-padded to five digits.
    Assert.Contains("<Xml担当者>00002</Xml担当者>", xml)
    Assert.Contains("<Xml担当Level>2</Xml担当Level>", xml)
  End Sub

  <Fact>
  Public Sub KeysThatAreOffRaiseNothingAndShiftShowsTheSecondPage()
    Dim frm = StartScreen()
    Dim fp = Ctl(Of cntFkeyPanel.cntFkeyPanel)(frm, "CntFP")
    Dim pressed As New List(Of Integer)
    AddHandler fp.cntFkey_Down, Sub(k) pressed.Add(k)
    ' F10 is off, so it raises nothing.
    Press(frm, Keys.F10)
    ' Cancels the staff picker that Shift+F1 opens. Shift+F1 comes through the panel event as 13,
    ' which is 12 past F1.
    Answer(Cancel)
    Press(frm, Keys.F1 Or Keys.Shift)
    Assert.Equal({13}, pressed)
    frm.Close()
  End Sub

  <Fact>
  Public Sub F3ResetsTheScreen()
    Dim frm = StartScreen()
    Ctl(Of TextBox)(frm, "txtCSV_File").Text = "x.csv"
    ' F3 clears the CSV path that was typed in just before.
    Press(frm, Keys.F3)
    Assert.Equal("", Ctl(Of TextBox)(frm, "txtCSV_File").Text)
    frm.Close()
  End Sub
End Class
