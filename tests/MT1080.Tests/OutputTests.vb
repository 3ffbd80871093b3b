Imports System.Text

''' <summary>F5 show, F6 print, F7 PDF and F8 CSV of the rows that a read rejected.</summary>
Public Class OutputTests
  Private ReadOnly frm As mFrmMT1080
  Private ReadOnly Out As String = Path.Combine(Path.GetTempPath(), "mt1080_" & Guid.NewGuid().ToString("N"))

  ' Rows 2 and 4 are rejected.
  Public Sub New()
    frm = StartScreen()
    ' xUnit builds a new instance for each test, so every test starts on a fresh screen that has
    ' just read these four rows. Row 2 differs in tenpo ("9") and row 4 in sex ("0").
    ImportTests.SearchAndRead(frm, ImportTests.CsvFile(ImportTests.Row(200, 9200, "良い"), ImportTests.Row(201, 9201, "店違い", tenpo:="9"),
                                                       ImportTests.Row(202, 9202, "良い2"), ImportTests.Row(203, 9203, "性別違い", sex:="0")))
  End Sub

  ''' <summary>
  ''' Looks up the message text by number in the msg table, so the assertions follow whatever text
  ''' the database holds.
  ''' </summary>
  Private Function Msg(ByVal no As Integer) As String
    Return Scalar("SELECT msg FROM msg WHERE no = @p1", no)
  End Function

  <Fact>
  Public Sub F8WritesTitleHeaderAndRejectedRowsInShiftJis()
    ' The reply is queued before the key press, so it is ready when F8 asks for a file name.
    Answer(FileName(Out & ".csv"))
    Press(frm, Keys.F8)
    ' The file is read as Shift_JIS and must hold exactly four lines: title, header, then rows 2
    ' and 4 only, each giving its line number and the field at fault. Rows 1 and 3 must not
    ' appear.
    Assert.Equal({"顧客ＣＳＶ取込処理(MT1080)", "ライン,顧客,名前,エラー内容,,", "2,201,店違い, ,加入店舗(9),", "4,203,性別違い, ,性別(C),"},
                 File.ReadAllLines(Out & ".csv", Encoding.GetEncoding("Shift_JIS")))
    Assert.Equal(Msg(27), gobjCommDB.mstrMsg_1)
    frm.Close()
  End Sub

  <Fact>
  Public Sub F8WritesNothingWhenCancelledOrTheExtensionIsWrong()
    Answer(Cancel)
    Press(frm, Keys.F8)
    ' A cancelled dialog gives message 21, and a name without ".csv" gives message 22.
    Assert.Equal(Msg(21), gobjCommDB.mstrMsg_1)
    Answer(FileName(Out & ".txt"))
    Press(frm, Keys.F8)
    Assert.Equal(Msg(22), gobjCommDB.mstrMsg_1)
    Assert.Empty(Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(Out) & "*"))
    frm.Close()
  End Sub

  <Fact>
  Public Sub F5ShowsExactlyTheRejectedRowsWithTheirNumbers()
    Dim shown As String = ""
    ' The handler returns False while the viewer text is still empty. Once the text is filled, it
    ' keeps the text and presses F1 on the viewer form.
    Answer(Function(f)
             shown = f.Controls.OfType(Of DataDynamics.ActiveReports.Viewer.Viewer)().First().Text
             If shown = "" Then Return False
             Press(f, Keys.F1)
             Return True
           End Function)
    Press(frm, Keys.F5)
    ' Keeps only the lines that start with a digit, which are the data rows, and drops the title
    ' and header lines.
    Dim rows = shown.Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) Char.IsDigit(l(0))).ToArray()
    Assert.Equal({"2  201  店違い   ,加入店舗(9)", "4  203  性別違い   ,性別(C)"}, rows)
    Assert.StartsWith("顧客ＣＳＶ取込  処理エラーリスト", shown)
    frm.Close()
  End Sub

  <Fact>
  Public Sub F6PrintsOnThePrinterOfTheSettings()
    gstrIniプリンター = "事務所"
    Press(frm, Keys.F6)
    ' The print goes to printed.txt in Dir, and that file begins with the printer name taken from
    ' gstrIniプリンター.
    Dim printed = File.ReadAllText(Path.Combine(Dir, "printed.txt"))
    Assert.StartsWith("printer: 事務所", printed)
    Assert.Contains("4  203  性別違い", printed)
    Assert.Equal(Msg(25), gobjCommDB.mstrMsg_1)
    frm.Close()
  End Sub

  <Fact>
  Public Sub F7ExportsAPdfHoldingTheRejectedRows()
    Answer(FileName(Out & ".pdf"))
    Press(frm, Keys.F7)
    ' With "-" as its output argument, pdftotext writes the text to standard output. The output is
    ' read to the end before WaitForExit so that a full pipe cannot block the child process.
    Dim p = Process.Start(New ProcessStartInfo("pdftotext", Out & ".pdf -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.UTF8})
    ' Runs of whitespace are collapsed to one space, so the PDF layout spacing does not affect the
    ' match.
    Dim text = System.Text.RegularExpressions.Regex.Replace(p.StandardOutput.ReadToEnd(), "\s+", " ")
    p.WaitForExit()
    Assert.Contains("顧客ＣＳＶ取込 処理エラーリスト", text)
    Assert.Contains("2 201 店違い ,加入店舗(9) 4 203 性別違い ,性別(C)", text)
    frm.Close()
  End Sub
End Class
