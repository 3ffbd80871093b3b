''' <summary>F11 search, F10 read and F12 execute of a customer CSV file in the default layout.</summary>
Public Class ImportTests

  ''' <summary>A data row of the default layout: 55 columns, valid unless a value is given.</summary>
  Public Shared Function Row(ByVal cd As Long, ByVal ccd As Long, ByVal name As String, Optional ByVal tenpo As String = "1",
                             Optional ByVal tanto As String = "1", Optional ByVal syokaisya As String = "0", Optional ByVal sex As String = "1") As String
    ' Every column starts as "0". The named ones are: index 0 code, 1 card, 2 name, 14 store, 15
    ' staff, 16 introducer, 17 a yyyymmdd date and 18 sex. Index 53 is "-", which the layout test
    ' reads as the name once the name's column is 054.
    Dim cols = Enumerable.Repeat("0", 55).ToArray()
    For i = 3 To 12
      cols(i) = "x"
    Next
    cols(0) = cd : cols(1) = ccd : cols(2) = name : cols(14) = tenpo : cols(15) = tanto : cols(16) = syokaisya
    cols(17) = "20140611" : cols(18) = sex : cols(19) = "2" : cols(49) = "メモ" : cols(53) = "-"
    Return String.Join(",", cols)
  End Function

  ''' <summary>A CSV file with the type row and the head row before the rows.</summary>
  Public Shared Function CsvFile(ByVal ParamArray rows() As String) As String
    ' A fresh GUID name gives each test its own file in the temp folder.
    Dim file = Path.Combine(Path.GetTempPath(), "mt1080_" & Guid.NewGuid().ToString("N") & ".csv")
    ' The type row is what the search compares with the layout's type. Only the rows after these
    ' two header rows are counted, so three rows give a count of 3.
    IO.File.WriteAllLines(file, {"顧客", "顧客,カード,名前"}.Concat(rows))
    Return file
  End Function

  ''' <summary>F11 with the file chosen in the dialog, then F10.</summary>
  Public Shared Sub SearchAndRead(ByVal frm As mFrmMT1080, ByVal file As String)
    ' The answer is queued before F11, because F11 opens a modal file dialog that waits until the
    ' timer fills it in.
    Answer(FileName(file))
    Press(frm, Keys.F11)
    Press(frm, Keys.F10)
  End Sub

  ''' <summary>
  ''' The panel's enabled flags are indexed by key number, so index 10 is F10 and index 12 is F12.
  ''' </summary>
  Private Shared Function Keys_(ByVal frm As mFrmMT1080) As Boolean()
    Return Ctl(Of cntFkeyPanel.cntFkeyPanel)(frm, "CntFP").mcntFPintF_FUNC
  End Function

  <Fact>
  Public Sub SearchCountsTheDataRowsAndTurnsOnRead()
    Dim frm = StartScreen()
    Dim file = CsvFile(Row(200, 9200, "新規"), Row(201, 9201, "新規2"), Row(202, 9202, "新規3"))
    Answer(FileName(file))
    Press(frm, Keys.F11)
    Assert.Equal(file, Ctl(Of TextBox)(frm, "txtCSV_File").Text)
    Assert.Equal("3", Ctl(Of Label)(frm, "lblRead_Co").Text)
    ' After a search, read is on but execute stays off until a read.
    Assert.True(Keys_(frm)(10))
    Assert.False(Keys_(frm)(12))
    frm.Close()
  End Sub

  <Fact>
  Public Sub ReadCountsRowsAndNamesTheErrorsOfRejectedOnes()
    Dim frm = StartScreen()
    ' Store 9 belongs to company 2, staff 99 and introducer 555 are unknown, while 100 is the
    ' fixture's customer. So three rows are rejected and two pass.
    SearchAndRead(frm, CsvFile(Row(200, 9200, "良い"), Row(201, 9201, "店違い", tenpo:="9", sex:="3"),
                               Row(202, 9202, "担当違い", tanto:="99"), Row(203, 9203, "紹介違い", syokaisya:="555"),
                               Row(204, 9204, "紹介済", syokaisya:="100")))
    Assert.Equal("3", Ctl(Of Label)(frm, "lblNG_Co").Text)
    Assert.Equal("2", Ctl(Of Label)(frm, "lblOK_Co").Text)
    ' Rows are indexed from 1, and a row with several faults lists each one after " ,".
    Assert.Equal(" ,加入店舗(9),性別(C)", gudtKMF(2).mstrErr)
    Assert.Equal(" ,担当者(99)", gudtKMF(3).mstrErr)
    Assert.Equal(" ,紹介者(555)", gudtKMF(4).mstrErr)
    Assert.Equal(0, gudtKMF(5).mintERR)
    Assert.True(Keys_(frm)(12))
    Assert.True(Keys_(frm)(8))
    frm.Close()
  End Sub

  <Fact>
  Public Sub ExecuteInsertsNewCardsUpdatesKnownOnesInLayoutItemsAndWritesTheSendTable()
    Dim frm = StartScreen()
    ' The kana item's flag goes from 0001 to 0000, so the update leaves the stored kana キゾン rather
    ' than taking the file's "x".
    frm.mXml画面定義.Xmlカナ = frm.mXml画面定義.Xmlカナ.Replace(",0001,004,", ",0000,004,")
    ' The edited layout takes effect only once the items are rebuilt from it.
    Call_(frm, "subXml_to_項目Data")
    SearchAndRead(frm, CsvFile(Row(200, 9200, "新しい客"), Row(100, 9100, "更新顧客")))
    Press(frm, Keys.F12)
    Assert.Equal({"実行処理を終了しました。"}, Messages)
    Assert.Equal("新しい客", Scalar("SELECT nm FROM kmf WHERE kaisya = 1 AND ccd = 9200 AND cd = 200 AND tnmtno = 1 AND pgmid = 'MT1080'"))
    Assert.Equal("更新顧客/キゾン/2", Scalar("SELECT nm || '/' || kana || '/' || marr FROM kmf WHERE kaisya = 1 AND ccd = 9100"))
    ' Inserted and updated rows both reach the send table, and customer 100 appears only once
    ' there.
    Assert.Equal("100更新顧客,200新しい客", Scalar("SELECT string_agg(cd || nm, ',' ORDER BY cd) FROM kmf_send"))
    Assert.Equal(2, gintTouroku_Co)
    frm.Close()
  End Sub

  <Fact>
  Public Sub UntickedNewAndUpdateWriteNothing()
    Dim frm = StartScreen()
    Ctl(Of CheckBox)(frm, "chkNEW").Checked = False
    Ctl(Of CheckBox)(frm, "chkUPDATE").Checked = False
    SearchAndRead(frm, CsvFile(Row(200, 9200, "新しい客"), Row(100, 9100, "更新顧客")))
    Press(frm, Keys.F12)
    Assert.Equal("既存顧客/1", Scalar("SELECT max(nm) || '/' || count(*) FROM kmf"))
    ' Both rows are still counted as written, though neither is registered.
    Assert.Equal(2, gintWrite_Co)
    Assert.Equal(0, gintTouroku_Co)
    frm.Close()
  End Sub

  <Fact>
  Public Sub SearchRefusesAnotherTypeRowAndShortRows()
    Dim frm = StartScreen()
    ' With the type changed to 商品, the file's 顧客 type row no longer matches.
    frm.mXml画面定義.Xml種別 = frm.mXml画面定義.Xml種別.Replace("Dummy       ,      ", "Dummy,商品")
    Call_(frm, "subXml_to_項目Data")
    Answer(FileName(CsvFile(Row(200, 9200, "a"))))
    Press(frm, Keys.F11)
    frm.mXml画面定義.Xml種別 = frm.mXml画面定義.Xml種別.Replace("商品", "顧客")
    Call_(frm, "subXml_to_項目Data")
    Answer(FileName(CsvFile(Row(200, 9200, "a"), "1,2,3")))
    Press(frm, Keys.F11)
    Dim oneShort = Row(201, 9201, "b")
    ' Dropping the last column leaves 54 of the 55 columns.
    Answer(FileName(CsvFile(Row(200, 9200, "a"), oneShort.Remove(oneShort.LastIndexOf(",")))))
    Press(frm, Keys.F11)
    Assert.Equal("ファイルの種別が違います。", Messages(0))
    Assert.EndsWith("カラムが : 3 カラムしかありません。", Messages(1))
    Assert.EndsWith("カラムが : 54 カラムしかありません。", Messages(2))
    ' F10 stays off after every refused search.
    Assert.False(Keys_(frm)(10))
    frm.Close()
  End Sub
End Class
