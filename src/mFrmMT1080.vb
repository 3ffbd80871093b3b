' Imports a customer CSV file into the customer master, using a field layout kept in an XML file.
' Load opens or reuses the database connection and copies the start-up settings into module
' globals. Shown then reads the layout, writing a default one when none exists, builds the
' function-key panel, makes the operator confirm a staff code and loads the lookup tables. After
' that the keys run in order: F11 picks a file and checks its column counts, F10 parses each data
' line into the global gudtKMF array and validates every field, and F12 inserts or updates the
' records that carry no error. F5 to F8 print, export to PDF or write to CSV the rejected lines,
' and Fkey records which panel keys each stage allows.
Imports MT1080.ModMT1080_Main
Imports System.IO
Imports System.Xml.Serialization

Public Class mFrmMT1080
  ''' <summary>
  ''' True only when Load opened the connection itself. FormClosed closes the connection only in
  ''' that case, so a connection that was already open before this form started stays open.
  ''' </summary>
  Private mblnDBOpen As Boolean
  ''' <summary>
  ''' Holds the wanted enabled state of panel slots 1 to 24; the copy loops never touch slot 0.
  ''' Changing a key takes two steps: set its entry here, then call subFkey_Function, which copies
  ''' all 24 entries into the panel and redraws it.
  ''' </summary>
  Private Fkey(24) As Boolean

  ''' <summary>
  ''' While True, subTANTO_Get skips the staff check entirely. It is raised around the staff lookup
  ''' dialog and cleared again at the end of every subTANTO_Get call.
  ''' </summary>
  Private mblnChk_Cancel As Boolean
  ''' <summary>
  ''' Set to True at the start of every staff check and back to False only by subTANTO_OK, so it
  ''' stays True after a failed or cancelled check.
  ''' </summary>
  Private mblnERR_On As Boolean
  Private mblnFButton_On As Boolean

  ''' <summary>
  ''' Holds the control that was active when subTextBox_Leave last ran.
  ''' </summary>
  Private mconCONTROL As New Control
  Private mlbl処理区分 As New Label
  Private mintBumon As Integer


  ''' <summary>
  ''' Holds one definition line per item, each a comma-separated string whose fields are, by
  ''' position: dummy text, caption, enabled flag, CSV column number (1-based), check flag, numeric
  ''' flag, zero flag and size limit. XmlSerializer writes public fields as elements named after the
  ''' members, so a renamed member no longer matches the elements in existing layout files.
  ''' </summary>
  Structure XmlData
    ''' <summary>
    ''' The first line holds the captions of the layout columns themselves; only its second field is
    ''' used, as the screen title.
    ''' </summary>
    Public Xml名称 As String
    Public Xmlタイトル As String
    ''' <summary>
    ''' The caption field of this line is the expected text of the first CSV column on the type
    ''' line. Its flag field says whether the file starts with such a line.
    ''' </summary>
    Public Xml種別 As String

    ''' <summary>
    ''' Only the flag field of this line is read; it says whether the file has a header line after
    ''' the optional type line.
    ''' </summary>
    Public Xmlヘダー As String
    Public Xml顧客 As String
    Public Xmlカード As String
    Public Xml名前 As String
    Public Xmlカナ As String
    Public Xml電話 As String
    Public Xml携帯 As String
    Public Xmlファックス As String
    Public Xmlメール1 As String
    Public Xmlメール2 As String
    Public Xml郵便 As String
    Public Xml住所1 As String
    Public Xml住所2 As String
    Public Xml住所3 As String
    Public Xml顧客親 As String
    Public Xml加入店 As String
    Public Xml担当者 As String
    Public Xml紹介者 As String
    Public Xml入会 As String
    Public Xml性別 As String
    Public Xml結婚 As String
    Public Xml生年 As String
    Public Xml職業 As String
    Public Xml地区 As String
    Public Xmlランク As String
    Public Xml自由1 As String
    Public Xml自由2 As String
    Public Xml自由3 As String
    Public Xml自由4 As String
    Public Xml自由5 As String
    Public Xml自由6 As String
    Public Xml買上履歴 As String
    Public XmlDM送付 As String
    Public Xmlメー送付 As String
    Public Xml売価区分 As String
    Public Xml売掛F As String
    Public Xml売掛親 As String
    Public Xml限度額 As String
    Public Xml締日1 As String
    Public Xml入金1 As String
    Public Xml締日2 As String
    Public Xml入金2 As String
    Public Xml締日3 As String
    Public Xml入金3 As String
    Public Xml締日4 As String
    Public Xml入金4 As String
    Public Xml得意先 As String
    Public Xml最終売上 As String
    Public Xml最終ポ日 As String
    Public Xml最終ポ As String
    Public Xml備考 As String
    Public Xml最終ポ時 As String
    Public Xml削除日付 As String
    Public Xml顧客ポラ As String
    Public Xml有効 As String
    ''' <summary>
    ''' Report and error-CSV captions. Fields 1 to 30 of this line fill one report header entry, so
    ''' the line needs at least 31 comma-separated fields.
    ''' </summary>
    Public Xml帳票ヘッダーA As String

    Public Xmlプリンター As String      '20140611
  End Structure
  ''' <summary>
  ''' The current layout. It is replaced as a whole on each read and copied into the layout editor
  ''' field by field on F21.
  ''' </summary>
  Public mXml画面定義 As New XmlData
  ''' <summary>
  ''' This path is relative; gstrAPL_PATH is put in front of it when the full path is built.
  ''' </summary>
  Public mstr画面定義_File As String = "\INI\MT1080_顧客CSV取込.xml"
  Public mstrXml画面定義_File As String
  ''' <summary>
  ''' Reading and writing the layout file both use this encoding and the serializer below, which
  ''' handles only XmlData.
  ''' </summary>
  Public Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
  Public serializer As New XmlSerializer(GetType(XmlData))


#Region " Windows フォーム デザイナで生成されたコード "

  Public Sub New()
    MyBase.New()

    ' Windows フォーム デザイナでの作成に必要です。
    InitializeComponent()

  End Sub

#End Region

  ''' <summary>
  ''' Any failure to start the common object or to open the database shows a message and ends the
  ''' whole process with End, so the rest of the form can count on a live connection.
  ''' </summary>
  Private Sub mFrmMT1080_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    gstrVER = "Ver " & Me.ProductVersion
    gstrAPL_PATH = Application.StartupPath

    gobjCommDB.mstrPATH = gstrAPL_PATH

    ' The settings copied from Xml初期設定 further down are read only after this call succeeds. End
    ' stops the process at once, so FormClosed does not run on this path.
    If Not gobjCommDB.pfc共通開始(Nothing) Then
      MsgBox("プログラム開始できませんでした。強制終了いたします。")
      End
    End If

    '** データベース開始 ******************************************************
    If mcnnMate.State = ConnectionState.Closed Then
      If gobjCommDB.pfcDBOpen() = False Then
        MsgBox("データベースに接続できませんでした。強制終了いたします。")
        End
      Else
        mcnnMate = gobjCommDB.mcnnMate
        mblnDBOpen = True
      End If
    Else
      ' An already open mcnnMate is handed to gobjCommDB and mblnDBOpen stays False, so this form
      ' will not close a connection it did not open.
      gobjCommDB.mcnnMate = mcnnMate
      mblnDBOpen = False
    End If
    ' Every helper object and the store selector share the one connection and the one common
    ' object. As a result the lookups, the customer master checks and the F12 write transaction
    ' all run on the same connection.
    gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
    gobjBumon.mcnnMate = gobjCommDB.mcnnMate
    gobjTanto.mcnnMate = gobjCommDB.mcnnMate
    gobjSystm.mcnnMate = gobjCommDB.mcnnMate
    gobjSname.mcnnMate = gobjCommDB.mcnnMate
    gFrm店舗選択.mcnnMate = gobjCommDB.mcnnMate
    gobjKmf.mcnnMate = gobjCommDB.mcnnMate

    gobjTenpo.mobjcommDB = gobjCommDB
    gobjBumon.mobjcommDB = gobjCommDB
    gobjTanto.mobjcommDB = gobjCommDB
    gobjSystm.mobjcommDB = gobjCommDB
    gobjSname.mobjcommDB = gobjCommDB
    gFrm店舗選択.gobjcommDB = gobjCommDB
    gobjKmf.mobjcommDB = gobjCommDB

    ' pfcGetSysdate fills mintSYSDATE and mintSYSDATE_Time, which the next two lines read, so this
    ' order must stay.
    gobjCommDB.pfcGetSysdate()

    gintSTART_Date = gobjCommDB.mintSYSDATE
    gintSTART_Time = gobjCommDB.mintSYSDATE_Time

    ' From here on Load only copies loaded start-up settings into module globals. Later code reads
    ' the globals, and FormClosed writes some of them back.
    gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
    gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
    gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
    gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
    gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
    glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
    gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
    gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

    gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
    gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
    gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last

    gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
    gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
    gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last

    gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
    gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
    gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
    gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

    gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
    gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level

    gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
    gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
    gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
    gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo

    gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
    gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
    gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
    gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日

    gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
    gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

  End Sub

  ''' <summary>
  ''' Finishes set-up once the form is visible. The steps run in this order: layout, header panel,
  ''' function keys, screen reset, staff confirmation, and last the lookup tables that F10
  ''' validation needs.
  ''' </summary>
  Private Sub FrmMT1080_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    Dim i As Integer

    ' Clears the validity flag of item slots 0 to 80. Reading the layout then sets the flag again
    ' for each item the layout defines, so items the layout lacks stay False.
    For i = 0 To 80
      gobjKmf.mbln有効(i) = False
    Next

    ' The layout must load before the header panel is filled, because gHeaderTitle comes from it.
    ' A layout that cannot be read has closed the form already.
    Call subXml_画面定義_Read()
    If IsDisposed Then
      Exit Sub
    End If

    CntHP.mcntHP_Init()
    CntFP.mcntFP_Init()

    ' Header slots 0 to 8 hold the title, name, version, and the store, terminal and staff
    ' captions with their numbers. Slot 9 receives the staff name from subTANTO_OK.
    CntHP.mcntHP_NAME(0) = gHeaderTitle
    CntHP.mcntHP_NAME(1) = gstrName
    CntHP.mcntHP_NAME(2) = gstrVER
    CntHP.mcntHP_NAME(3) = "店舗番号:"
    CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
    CntHP.mcntHP_NAME(5) = "端末番号:"
    CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
    CntHP.mcntHP_NAME(7) = "担当者:"
    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")


    CntHP.mcntHP_Disp()


    ' Each key needs an enabled flag, a label, button text and two colours. Slots 13, 17 and 21
    ' reuse the labels F1, F5 and F9 with a trailing space, but CntFP_cntFkey_Down dispatches them
    ' separately from slots 1, 5 and 9.
    CntFP.mcntFPintF_FUNC(0) = True
    CntFP.mcntFPintF_FUNC(1) = True
    CntFP.mcntFPstrL_NAME(1) = "F1"
    CntFP.mcntFPstrB_NAME(1) = "終了"
    CntFP.mcntFPcolBColor(1) = Color.LightCoral
    CntFP.mcntFPcolFColor(1) = Color.Black

    CntFP.mcntFPintF_FUNC(3) = True
    CntFP.mcntFPstrL_NAME(3) = "F3"
    CntFP.mcntFPstrB_NAME(3) = "中止"
    CntFP.mcntFPcolBColor(3) = Color.LightPink
    CntFP.mcntFPcolFColor(3) = Color.Red

    CntFP.mcntFPintF_FUNC(5) = True
    CntFP.mcntFPstrL_NAME(5) = "F5"
    CntFP.mcntFPstrB_NAME(5) = "ｴﾗｰ表示"
    CntFP.mcntFPcolBColor(5) = gcolBフリー
    CntFP.mcntFPcolFColor(5) = gcolFフリー

    CntFP.mcntFPintF_FUNC(6) = True
    CntFP.mcntFPstrL_NAME(6) = "F6"
    CntFP.mcntFPstrB_NAME(6) = "ｴﾗｰ印字"
    CntFP.mcntFPcolBColor(6) = gcolB新規
    CntFP.mcntFPcolFColor(6) = gcolF新規

    CntFP.mcntFPintF_FUNC(7) = True
    CntFP.mcntFPstrL_NAME(7) = "F7"
    CntFP.mcntFPstrB_NAME(7) = "ｴﾗｰＰＤＦ"
    CntFP.mcntFPcolBColor(7) = gcolB変更
    CntFP.mcntFPcolFColor(7) = gcolF変更

    CntFP.mcntFPintF_FUNC(8) = True
    CntFP.mcntFPstrL_NAME(8) = "F8"
    CntFP.mcntFPstrB_NAME(8) = "ｴﾗｰＣＳＶ"
    CntFP.mcntFPcolBColor(8) = gcolB削除
    CntFP.mcntFPcolFColor(8) = gcolF削除


    CntFP.mcntFPintF_FUNC(9) = True
    CntFP.mcntFPstrL_NAME(9) = "F9"
    CntFP.mcntFPstrB_NAME(9) = "定義確認"
    CntFP.mcntFPcolBColor(9) = gcolB印字
    CntFP.mcntFPcolFColor(9) = gcolF印字

    CntFP.mcntFPintF_FUNC(10) = True
    CntFP.mcntFPstrL_NAME(10) = "F10"
    CntFP.mcntFPstrB_NAME(10) = "読込"
    CntFP.mcntFPcolBColor(10) = Color.LightGray
    CntFP.mcntFPcolFColor(10) = Color.Black

    CntFP.mcntFPintF_FUNC(11) = True
    CntFP.mcntFPstrL_NAME(11) = "F11"
    CntFP.mcntFPstrB_NAME(11) = "検索"
    CntFP.mcntFPcolBColor(11) = Color.LightGray
    CntFP.mcntFPcolFColor(11) = Color.Black

    CntFP.mcntFPintF_FUNC(12) = True
    CntFP.mcntFPstrL_NAME(12) = "F12"
    CntFP.mcntFPstrB_NAME(12) = "実行"
    CntFP.mcntFPcolBColor(12) = Color.WhiteSmoke
    CntFP.mcntFPcolFColor(12) = Color.DarkGreen

    CntFP.mcntFPintF_FUNC(13) = True
    CntFP.mcntFPstrL_NAME(13) = "F1 "
    CntFP.mcntFPstrB_NAME(13) = "担当者"
    CntFP.mcntFPcolBColor(13) = Color.LightGray
    CntFP.mcntFPcolFColor(13) = Color.Black

    CntFP.mcntFPintF_FUNC(17) = True
    CntFP.mcntFPstrL_NAME(17) = "F5 "
    CntFP.mcntFPstrB_NAME(17) = "設定"
    CntFP.mcntFPcolBColor(17) = Color.LightGray
    CntFP.mcntFPcolFColor(17) = Color.Black

    CntFP.mcntFPintF_FUNC(21) = True
    CntFP.mcntFPstrL_NAME(21) = "F9 "
    CntFP.mcntFPstrB_NAME(21) = "定義変更"
    CntFP.mcntFPcolBColor(21) = Color.LightPink
    CntFP.mcntFPcolFColor(21) = Color.Red

    ' Copies the panel state into Fkey; sub画面初期化 below then replaces most of it with the start
    ' state.
    For i = 1 To 24
      Fkey(i) = CntFP.mcntFPintF_FUNC(i)

    Next

    CntFP.cntsubFP_Disp(1)

    ' Sets the start key state and clears the counts. The layout must already be converted at this
    ' point, because the title and the type and header captions are read from it.
    Call sub画面初期化()

    ' The cancel flag is cleared so that subTANTO_Get really checks the stored staff code. Passing
    ' False means no password is asked for this first check.
    mblnChk_Cancel = False
    subTANTO_Get(False)

    ' Slot 8 is rewritten from glngIni担当者, which subTANTO_OK updates whenever a check succeeds.
    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

    ' Loops only while the code in header slot 8 is zero or less. A positive but unregistered code
    ' leaves the loop after the first check, with slot 9 showing the not-registered text.
    Do While CLng(CntHP.mcntHP_NAME(8)) <= 0
      Call subTANTO_Get(False)
    Loop

    CntHP.mcntHP_Disp()

    ' Inserting new customers and updating existing ones both start enabled; sub実行処理 reads the two
    ' boxes when F12 runs.
    chkNEW.Checked = True
    chkUPDATE.Checked = True
    ' Loads the store, department, staff and name-code tables that the checks in
    ' FncFncCSV_Data_Set search. It adds key columns to the global tables, so it runs here once
    ' per form.
    SubDataTable_set()
  End Sub

  ''' <summary>
  ''' Pushes Fkey into the panel and redraws the normal page. Every stage change in the key handler
  ''' ends with this call.
  ''' </summary>
  Private Sub subFkey_Function()
    Dim i As Integer

    For i = 1 To 24
      CntFP.mcntFPintF_FUNC(i) = Fkey(i)

    Next

    CntFP.cntsubFP_Disp(1)

  End Sub

  Private Sub subTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    mconCONTROL = Me.ActiveControl  'フォーカスをもっているコントロールを取得
  End Sub

  ''' <summary>
  ''' Holding Shift switches the panel to page 2 until KeyUp returns it to page 1. F1 to F24 become
  ''' slot numbers by their offset from F1: F10 is Keys.F1 + 9, so it becomes slot 10.
  ''' </summary>
  Private Sub FrmMT1080_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    If e.KeyCode = Keys.ShiftKey Then
      CntFP.cntsubFP_Disp(2)
    ElseIf e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F24 Then

      CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)

    ElseIf e.KeyCode = Keys.Home Then
    End If

  End Sub

  Private Sub subForcus実行(ByVal intTabIndex As Integer)

  End Sub

  ''' <summary>
  ''' Marks every key release as handled, not only Shift.
  ''' </summary>
  Private Sub FrmMT1080_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
    If e.KeyCode = Keys.ShiftKey Then
      CntFP.cntsubFP_Disp(1)
    End If
    e.Handled = True
  End Sub

  Private Sub CntFP_cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer) Handles CntFP.cntFkey_Mouse

  End Sub

  ''' <summary>
  ''' Runs the action for the panel slot in e. Slots with no action fall through the empty cases.
  ''' </summary>
  Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
    Dim i As Integer


    Select Case e
      Case 1
        ' Closing raises FormClosed, which saves the staff code and the last-used folders.
        Me.Close()
      Case 3
        ' Cancel resets the screen and the keys. Records already parsed stay in gudtKMF until the
        ' next F10 read replaces them.
        Call sub画面初期化()
      Case 4
      Case 5
        ' F5, F6 and F7 each open the same print form after setting gintPrintType to 1, 2 or 3
        ' respectively.
        Dim frmPrint As New mFrmRptPrint
        gintPrintType = 1
        frmPrint.ShowDialog()
        frmPrint = Nothing
      Case 6
        Dim frmPrint As New mFrmRptPrint
        gintPrintType = 2
        ' The panel shows one stored message before the dialog opens and another after it closes.
        ' Refresh forces the first message to paint before the modal dialog blocks.
        With gobjCommDB
          If .FncGET_MSG(24, 24) Then
            CntFP.mcntFPstrMsg = .mstrMsg_1
          End If
        End With
        CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
        frmPrint.ShowDialog()
        frmPrint = Nothing
        With gobjCommDB
          If .FncGET_MSG(25, 25) Then
            CntFP.mcntFPstrMsg = .mstrMsg_1
          End If
        End With
        CntFP.cntsubFP_Disp(5)
      ' F7 first asks for the PDF file name through subPDFFile_Out. The print form opens in mode 3
      ' only when that dialog returns status 0.
      Case 7
        Dim frmPrint As New mFrmRptPrint
        With gobjCommDB
          If .FncGET_MSG(28, 28) Then
            CntFP.mcntFPstrMsg = .mstrMsg_1
          End If
        End With
        CntFP.cntsubFP_Disp(5)
        i = subPDFFile_Out()
        If i = 0 Then
          gintPrintType = 3
          frmPrint.ShowDialog()
          frmPrint = Nothing
        End If
      Case 8
        ' The message line is cleared right after the export, so any result message left by
        ' subＣＳＶ書出処理 is replaced by an empty one.
        Call subＣＳＶ書出処理()
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)

      Case 9
        ' F9 shows the layout read-only. Afterwards the panel is only redrawn; the key state does
        ' not change.
        Dim frm変更 As New FrmMT1080_変更
        frm変更.gblnRead_only = True
        frm変更.ShowDialog()
        frm変更 = Nothing
        CntFP.cntsubFP_Disp(1)

      ' F10 parses the file chosen by F11, and on success the keys follow the result. With 3
      ' rejected lines and 97 good ones, F5 to F8 and F12 are on. With no rejected lines the error
      ' outputs stay off, and with no good lines F12 stays off. Search, read, staff, settings and
      ' the layout keys are switched off, so neither the file nor the layout can change before
      ' execution.
      Case 10
        If FncCSV読込処理(gstrCSV_File_Name) = False Then
          ' A failed read resets the screen, which also clears the line count that F12 uses.
          Call sub画面初期化()
        Else
          lblOK_Co.Text = Format(gintOK_Co, "#0")
          lblNG_Co.Text = Format(gintNG_Co, "#0")
          Fkey(1) = True
          Fkey(3) = True
          If gintNG_Co = 0 Then
            Fkey(5) = False
            Fkey(6) = False
            Fkey(7) = False
            Fkey(8) = False
          Else
            Fkey(5) = True
            Fkey(6) = True
            Fkey(7) = True
            Fkey(8) = True
          End If
          Fkey(10) = False
          Fkey(11) = False
          If gintOK_Co = 0 Then
            Fkey(12) = False
          Else
            Fkey(12) = True
          End If

          Fkey(13) = False
          Fkey(17) = False
          Fkey(9) = False
          Fkey(21) = False
          Call subFkey_Function()
          CntFP.cntsubFP_Focus(12)

        End If

      Case 11
        ' F11 runs the file dialog and the format check. On success only exit, cancel and read
        ' stay on, and focus moves to F10.
        If FncCSV検索処理() = False Then
          Call sub画面初期化()
        Else
          txtCSV_File.Text = gstrCSV_File_Name
          ' gstrCSV_File_Co counts data lines only, after the type and header lines have been
          ' subtracted. F10 and F12 read this label back as their progress maximum and loop bound.
          lblRead_Co.Text = Format(gstrCSV_File_Co, "#,##0")
          Fkey(1) = True
          Fkey(3) = True
          Fkey(5) = False
          Fkey(6) = False
          Fkey(7) = False
          Fkey(8) = False
          Fkey(10) = True
          Fkey(11) = False
          Fkey(12) = False
          Fkey(13) = False
          Fkey(17) = False
          Fkey(9) = False
          Fkey(21) = False
          Call subFkey_Function()
          CntFP.cntsubFP_Focus(10)
        End If
      Case 12
        ' Writes the error-free records; the two check boxes decide whether inserts and updates
        ' are allowed.
        Call sub実行処理()

      Case 13
        ' Raises the cancel flag and opens the staff lookup through item slot 0, whose column
        ' field names the staff master.
        mblnChk_Cancel = True
        Call subHome_Key_Down(0)

      Case 14
      Case 15
      Case 16
      Case 17
        ' F17 opens the settings form; afterwards only the panel is redrawn.
        Dim frmSet設定 As New FrmMT1080_設定
        frmSet設定.ShowDialog()
        frmSet設定 = Nothing
        CntFP.cntsubFP_Disp(1)

      Case 18
      Case 19
      Case 20
      Case 21
        ' Opens the layout editor with a copy of every layout field, assigned one at a time. A
        ' field added to XmlData needs its own line here, or the editor starts with that field
        ' empty.
        Dim frm変更 As New FrmMT1080_変更
        frm変更.mXml画面定義.Xml名称 = mXml画面定義.Xml名称
        frm変更.mXml画面定義.Xmlタイトル = mXml画面定義.Xmlタイトル
        frm変更.mXml画面定義.Xml種別 = mXml画面定義.Xml種別
        frm変更.mXml画面定義.Xmlヘダー = mXml画面定義.Xmlヘダー
        frm変更.mXml画面定義.Xml顧客 = mXml画面定義.Xml顧客
        frm変更.mXml画面定義.Xmlカード = mXml画面定義.Xmlカード
        frm変更.mXml画面定義.Xml名前 = mXml画面定義.Xml名前
        frm変更.mXml画面定義.Xmlカナ = mXml画面定義.Xmlカナ
        frm変更.mXml画面定義.Xml電話 = mXml画面定義.Xml電話
        frm変更.mXml画面定義.Xml携帯 = mXml画面定義.Xml携帯
        frm変更.mXml画面定義.Xmlファックス = mXml画面定義.Xmlファックス
        frm変更.mXml画面定義.Xmlメール1 = mXml画面定義.Xmlメール1
        frm変更.mXml画面定義.Xmlメール2 = mXml画面定義.Xmlメール2
        frm変更.mXml画面定義.Xml郵便 = mXml画面定義.Xml郵便
        frm変更.mXml画面定義.Xml住所1 = mXml画面定義.Xml住所1
        frm変更.mXml画面定義.Xml住所2 = mXml画面定義.Xml住所2
        frm変更.mXml画面定義.Xml住所3 = mXml画面定義.Xml住所3
        frm変更.mXml画面定義.Xml顧客親 = mXml画面定義.Xml顧客親
        frm変更.mXml画面定義.Xml加入店 = mXml画面定義.Xml加入店
        frm変更.mXml画面定義.Xml担当者 = mXml画面定義.Xml担当者
        frm変更.mXml画面定義.Xml紹介者 = mXml画面定義.Xml紹介者
        frm変更.mXml画面定義.Xml入会 = mXml画面定義.Xml入会
        frm変更.mXml画面定義.Xml性別 = mXml画面定義.Xml性別
        frm変更.mXml画面定義.Xml結婚 = mXml画面定義.Xml結婚
        frm変更.mXml画面定義.Xml生年 = mXml画面定義.Xml生年
        frm変更.mXml画面定義.Xml職業 = mXml画面定義.Xml職業
        frm変更.mXml画面定義.Xml地区 = mXml画面定義.Xml地区
        frm変更.mXml画面定義.Xmlランク = mXml画面定義.Xmlランク
        frm変更.mXml画面定義.Xml自由1 = mXml画面定義.Xml自由1
        frm変更.mXml画面定義.Xml自由2 = mXml画面定義.Xml自由2
        frm変更.mXml画面定義.Xml自由3 = mXml画面定義.Xml自由3
        frm変更.mXml画面定義.Xml自由4 = mXml画面定義.Xml自由4
        frm変更.mXml画面定義.Xml自由5 = mXml画面定義.Xml自由5
        frm変更.mXml画面定義.Xml自由6 = mXml画面定義.Xml自由6
        frm変更.mXml画面定義.Xml買上履歴 = mXml画面定義.Xml買上履歴
        frm変更.mXml画面定義.XmlDM送付 = mXml画面定義.XmlDM送付
        frm変更.mXml画面定義.Xmlメー送付 = mXml画面定義.Xmlメー送付
        frm変更.mXml画面定義.Xml売価区分 = mXml画面定義.Xml売価区分
        frm変更.mXml画面定義.Xml売掛F = mXml画面定義.Xml売掛F
        frm変更.mXml画面定義.Xml売掛親 = mXml画面定義.Xml売掛親
        frm変更.mXml画面定義.Xml限度額 = mXml画面定義.Xml限度額
        frm変更.mXml画面定義.Xml締日1 = mXml画面定義.Xml締日1
        frm変更.mXml画面定義.Xml入金1 = mXml画面定義.Xml入金1
        frm変更.mXml画面定義.Xml締日2 = mXml画面定義.Xml締日2
        frm変更.mXml画面定義.Xml入金2 = mXml画面定義.Xml入金2
        frm変更.mXml画面定義.Xml締日3 = mXml画面定義.Xml締日3
        frm変更.mXml画面定義.Xml入金3 = mXml画面定義.Xml入金3
        frm変更.mXml画面定義.Xml締日4 = mXml画面定義.Xml締日4
        frm変更.mXml画面定義.Xml入金4 = mXml画面定義.Xml入金4
        frm変更.mXml画面定義.Xml得意先 = mXml画面定義.Xml得意先
        frm変更.mXml画面定義.Xml最終売上 = mXml画面定義.Xml最終売上
        frm変更.mXml画面定義.Xml最終ポ日 = mXml画面定義.Xml最終ポ日
        frm変更.mXml画面定義.Xml最終ポ = mXml画面定義.Xml最終ポ
        frm変更.mXml画面定義.Xml備考 = mXml画面定義.Xml備考
        frm変更.mXml画面定義.Xml最終ポ時 = mXml画面定義.Xml最終ポ時
        frm変更.mXml画面定義.Xml削除日付 = mXml画面定義.Xml削除日付
        frm変更.mXml画面定義.Xml顧客ポラ = mXml画面定義.Xml顧客ポラ
        frm変更.mXml画面定義.Xml有効 = mXml画面定義.Xml有効
        frm変更.mXml画面定義.Xml帳票ヘッダーA = mXml画面定義.Xml帳票ヘッダーA
        frm変更.mXml画面定義.Xmlプリンター = mXml画面定義.Xmlプリンター
        frm変更.gblnRead_only = False
        frm変更.ShowDialog()
        ' When the editor reports a save, the layout is read again from file and the screen is
        ' reset. This recomputes the column map, the maximum column and the key state.
        If frm変更.gblnSetFlag Then
          Call subXml_画面定義_Read()
          Call sub画面初期化()
        End If
        frm変更 = Nothing
        CntFP.cntsubFP_Disp(1)
      Case 22
      Case 23
      Case 24
      Case 25
      Case 26
      Case 27
      Case 28
      Case 29
      Case 30
      Case 31
      Case 32
      Case 33
      Case 34
      Case 35
      Case 36
      Case Else
    End Select

    e = 0
  End Sub

  Private Sub sub処理区分画面設定()


  End Sub

  ''' <summary>
  ''' Opens the master lookup for the master number held in the column field of item slot intTag.
  ''' For slot 0 that is the title line's column field, 14 in the default layout, which is the case
  ''' handled below. Both extra search conditions are cleared, so the height changes further down
  ''' are skipped. When master 14 returns a choice, the code goes into header slot 8 and is checked
  ''' with a password. A cancel from slot 0 restores the keys.
  ''' </summary>
  Private Sub subHome_Key_Down(ByVal intTag As Integer)
    Dim intName As Integer
    Dim intMaster As Integer
    Dim frmMasterGet As frmMASTER_GET.mfrmMASTER_GET

    intName = gudt項目Data(intTag).intColam
    frmMasterGet = New frmMASTER_GET.mfrmMASTER_GET
    With frmMasterGet
      .mobjCmn = gobjCommDB
      .mcnnMate = gobjCommDB.mcnnMate

      .mblnInCond1_Flag = False
      .mstrInCond1_Name = ""
      .mlngInCond1_From = 0
      .mlngInCond1_To = 0

      .mblnInCond2_Flag = False
      .mstrInCond2_Name = ""
      .mlngInCond2_From = 0
      .mlngInCond2_To = 0

      .mintInMaster = intName
      .mintInKaisya = gintIni会社
      ' The flag stays raised while the dialog is open and is cleared just before the chosen code
      ' is checked.
      mblnChk_Cancel = True

      intMaster = .mintInMaster
      If .mblnInCond1_Flag Then
        .Height = 500

        If .mblnInCond2_Flag Then
          .Height = 525
        End If

      End If
      .ShowDialog()
      If .mblnOutFlag Then
        Select Case .mintInMaster

          Case 14
            ' The chosen code is written here padded to four digits; subTANTO_OK rewrites it
            ' padded to five digits once it is accepted.
            CntHP.mcntHP_NAME(8) = Format(.mlngOutCD, "0000")
            mblnChk_Cancel = False
            Call subTANTO_Get(True)

            ' After a successful choice, focus moves on and the panel keys are restored from Fkey.
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            Call subFkey_Function()

          Case 25

        End Select
      ElseIf intTag = 0 Then
        ' A cancelled lookup from slot 0 still restores the keys; other tags leave them as they
        ' are.
        Call subFkey_Function()
      End If
    End With
    frmMasterGet = Nothing

  End Sub

  ''' <summary>
  ''' Validates the staff code in header slot 8 against the staff master through gobjTanto. With
  ''' blnCheck False no password is asked; with True one is asked only when the staff record has a
  ''' non-zero password. An unknown staff code or a wrong password opens the lookup again through
  ''' subHome_Key_Down, which can call back into this method. The two methods recurse until a code
  ''' is accepted or the lookup is cancelled.
  ''' </summary>
  Private Sub subTANTO_Get(ByVal blnCheck As Boolean)
    mblnERR_On = True
    '----------------------------------------------------------------------------------------------------------
    ' ここから下で処理を行う
    '----------------------------------------------------------------------------------------------------------
    If mblnChk_Cancel = False Then
      Dim blnCheck_TOK As Boolean
      Dim lngTANTO_CD As Long
      ' The header text is converted to Long implicitly, so the slot must hold digits at this
      ' point.
      lngTANTO_CD = CntHP.mcntHP_NAME(8)
      gobjTanto.mintKAISYA = gintIni会社
      gobjTanto.mlngCD = lngTANTO_CD

      blnCheck_TOK = gobjTanto.fncTANTO_Check
      If blnCheck_TOK = True Then
        If blnCheck = False Then
          Call subTANTO_OK(lngTANTO_CD)
        ElseIf gobjTanto.mintPassWord = 0 Then
          Call subTANTO_OK(lngTANTO_CD)
        Else
          'ﾊﾟｽワード入力画面
          gobjPassWord.ShowDialog()
          ' The number read from gobjPassWord after its dialog closes is compared with the
          ' password on the staff record.
          If gobjTanto.mintPassWord = gobjPassWord.mintPassWord Then
            Call subTANTO_OK(lngTANTO_CD)
          Else
            MsgBox("パスワードが違います。担当者入力できません")
            mblnERR_On = True
            Call subHome_Key_Down(0)
          End If
        End If
      Else
        ' Slot 9 shows the not-registered text in place of the name and keeps it if the lookup
        ' that follows is cancelled.
        CntHP.mcntHP_NAME(9) = "担当者未登録"
        mblnERR_On = True
        Call subHome_Key_Down(0)
      End If
    End If
    ' The header is redrawn and the cancel flag cleared on every path, including the path where
    ' the check was skipped.
    CntHP.mcntHP_Disp()
    mblnChk_Cancel = False
  End Sub

  ''' <summary>
  ''' Accepts a staff code. It shows the code padded to five digits with the name, stores the code
  ''' and the staff level in the globals that FormClosed writes back to the settings, and clears the
  ''' error flag.
  ''' </summary>
  Private Sub subTANTO_OK(ByVal lngTANTO As Long)
    CntHP.mcntHP_NAME(8) = Format(lngTANTO, "00000")
    CntHP.mcntHP_NAME(9) = gobjTanto.mstrTANTO_Name
    glngIni担当者 = lngTANTO
    gintIni担当Level = gobjTanto.mintLevel
    mblnERR_On = False
  End Sub

  ''' <summary>
  ''' Writes the current staff, staff level and last CSV folders into the settings object before
  ''' psb共通終了 runs. It then closes the connection only if Load opened it, and sets the global helper
  ''' objects to Nothing, so nothing may use them after the form has closed.
  ''' </summary>
  Private Sub mFrmMT1080_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    ' Both values are stored as text, with the staff code zero-padded to five digits.
    gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
    gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
    gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
    gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast = gstrIniCSV_READ_PATHLast
    gobjCommDB.psb共通終了()

    If mblnDBOpen = True Then
      gobjCommDB.mcnnMate.Close()
    End If

    gobjCommDB = Nothing
    gobjTenpo = Nothing
    gobjBumon = Nothing

    gobjTanto = Nothing
    gobjSystm = Nothing
    gobjSname = Nothing

    gobjPassWord = Nothing
    gobjJan = Nothing
    gFrm店舗選択 = Nothing
    gobjKmf = Nothing

    Return

  End Sub

  ''' <summary>
  ''' Writes the rejected lines to a CSV file. The dialog fields on gobjCommDB are filled first,
  ''' then pfcCSV_Write_Main runs the dialog and reports a status. Status 0 leads to a title line, a
  ''' caption line and one line per rejected record; 1, 2 and any other value each show their own
  ''' stored message.
  ''' </summary>
  Private Sub subＣＳＶ書出処理()
    Dim intSTATUS As Integer
    Dim strFile As String

    With gobjCommDB
      If .FncGET_MSG(26, 26) Then
        CntFP.mcntFPstrMsg = .mstrMsg_1
      End If
    End With
    CntFP.cntsubFP_Disp(5)

    ' Full-width and half-width spaces are removed from the header title before it goes into the
    ' dialog title and the file name, so a title with spaces between words becomes one joined
    ' word.
    gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"


    ' When gintIniCSV_WRITE_Last is 1 the dialog starts in the last folder used; otherwise it
    ' starts in the configured export folder.
    If gintIniCSV_WRITE_Last = 1 Then
      gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
    Else
      gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
    End If
    gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
    gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
    gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
    gobjCommDB.pfcCSV_Write_Main()

    strFile = gobjCommDB.mstrCSV_Write_File_Name
    intSTATUS = gobjCommDB.mintCSV_Write_Status

    If intSTATUS = 0 Then

      If fncCSV_Write_Head() Then

        If fncCSV_Write_Item() Then
          With gobjCommDB
            If .FncGET_MSG(27, 27) Then
              CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
          End With
          CntFP.cntsubFP_Disp(5)
          ' The folder is remembered only after the whole file has been written; FormClosed then
          ' saves it as the last path.
          gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
        End If
      End If

    ElseIf intSTATUS = 1 Then
      With gobjCommDB
        If .FncGET_MSG(21, 21) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    ElseIf intSTATUS = 2 Then
      With gobjCommDB
        If .FncGET_MSG(22, 22) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    Else
      With gobjCommDB
        If .FncGET_MSG(20, 20) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    End If
  End Sub

  ''' <summary>
  ''' Writes the first line, which is the header title with the program id in brackets plus a line
  ''' break, and then the caption line. This first write passes False as the second argument to
  ''' pfcCSV_Write_Item, and every later line passes True. A failed write shows a stored message and
  ''' returns False, which stops the export.
  ''' </summary>
  Private Function fncCSV_Write_Head() As Boolean
    Dim strTITLE As String

    strTITLE = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

    If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strTITLE) Then

      If fncCSV_Write_Title() Then
        Return True
      Else
        Return False
      End If
    Else
      With gobjCommDB
        If .FncGET_MSG(20, 20) Then
          MsgBox(.mstrMsg_1)
        End If
      End With

      Return False
    End If

  End Function
  ''' <summary>
  ''' Builds the caption line from report header entry 0, which holds fields 1 to 4 of Xml帳票ヘッダーA.
  ''' With the default layout the line is "ライン,顧客,名前,エラー内容,,", that is the four captions followed by
  ''' two empty columns.
  ''' </summary>
  Private Function fncCSV_Write_Title() As Boolean
    Dim strTITLE(7) As String
    Dim strTitle2 As String
    Dim i As Integer

    i = 1
    strTITLE(1) = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1
    strTITLE(2) = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
    strTITLE(3) = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
    strTITLE(4) = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
    strTITLE(5) = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5

    strTitle2 = ""
    i = 0
    strTitle2 = strTitle2 & gudt帳票ヘッダー項目Data(i).mstrHeaderNm1 & ","
    strTitle2 = strTitle2 & gudt帳票ヘッダー項目Data(i).mstrHeaderNm2 & ","
    strTitle2 = strTitle2 & gudt帳票ヘッダー項目Data(i).mstrHeaderNm3 & ","
    strTitle2 = strTitle2 & gudt帳票ヘッダー項目Data(i).mstrHeaderNm4 & ",,"

    If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strTitle2) Then
      Return True
    Else
      With gobjCommDB
        If .FncGET_MSG(20, 20) Then
          MsgBox(.mstrMsg_1)
        End If
      End With

      Return False
    End If

  End Function
  ''' <summary>
  ''' Writes one line for each rejected record, from record 1 to the last: line number, customer
  ''' code, name and error text. The error text starts from the single space the record was
  ''' initialised with and gains ",caption(value)" for each error, so its parts spread over further
  ''' columns. Record 5 with code 1001, name ABC and an unknown store 7 gives "5,1001,ABC,
  ''' ,加入店舗(7),". The progress bar moves only when a line is written.
  ''' </summary>
  Private Function fncCSV_Write_Item() As Boolean
    Dim i As Integer
    Dim intREAD As Integer
    Dim strData As String
    Dim blnOK As Boolean

    i = 0
    blnOK = True

    CntFP.mcntFPintPbar(0) = UBound(gudtKMF)
    CntFP.mcntFPintPbar(1) = 0
    CntFP.cntsubFP_Disp(6)

    ' The upper bound of gudtKMF equals the number of parsed records, because F10 grows the array
    ' by one slot per data line and leaves slot 0 unused.
    For intREAD = 1 To UBound(gudtKMF)

      i = intREAD
        strData = ""
        If gudtKMF(i).mintERR <> 0 Then

          strData = strData & Format(intREAD, "#0") & ","
          strData = strData & Format(gudtKMF(i).mlngCD, "#0") & ","
          strData = strData & (gudtKMF(i).mstrNM) & ","
          strData = strData & (gudtKMF(i).mstrErr) & ","

          If FncCSV_Write(strData) = False Then
            blnOK = False
            Exit For
          Else
            CntFP.mcntFPintPbar(1) = intREAD
            CntFP.cntsubFP_Disp(6)
          End If

        End If

    Next intREAD
    Return blnOK

  End Function
  ''' <summary>
  ''' Writes one line and shows a stored message if the write fails.
  ''' </summary>
  Private Function FncCSV_Write(ByVal strData As String) As Boolean
    Dim blnOK As Boolean
    blnOK = True

    If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then
    Else
      With gobjCommDB
        If .FncGET_MSG(20, 20) Then
          MsgBox(.mstrMsg_1)
        End If
      End With
      blnOK = False
    End If
    Return blnOK
  End Function

  ''' <summary>
  ''' Sets up the file-open dialog on gobjCommDB, runs it and checks the chosen file. The dialog
  ''' starts in the last folder or in the configured import folder, as gintIniCSV_READ_Last selects.
  ''' Status 0 passes the file to FncCSV_File_Cheak, 1 and 2 show stored messages, and 3 returns
  ''' False without a message.
  ''' </summary>
  Private Function FncCSV検索処理() As Boolean
    Dim blnOK As Boolean
    Dim intSTATUS As Integer
    Dim strFile_S As String

    blnOK = True
    With gobjCommDB
      .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ読込"

      If gintIniCSV_READ_Last = 1 Then
        .mstrCSV_Read_Path = gstrIniCSV_READ_PATHLast
      Else
        .mstrCSV_Read_Path = gstrIniCSV_READ_PATH
      End If
      .mstrCSV_Read_File_Name = "*.CSV"
      .mstrCSV_Raed_Name = "*.CSV"
      ' System type 1 pre-fills a fixed file name; other system types offer every CSV file.
      If .gintSYS_TYPE = 1 Then
        .mstrCSV_Raed_Name = "顧客CSV取込_MT1080.csv"
      End If
      .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
      .pfcCSV_READ_Main()

      intSTATUS = .mintCSV_Read_Status
      strFile_S = .mstrCSV_Read_File_Name
      Select Case intSTATUS
        Case 0
          blnOK = FncCSV_File_Cheak(strFile_S)
        Case 1
          With gobjCommDB
            If .FncGET_MSG(21, 21) Then
              CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
          End With
          CntFP.cntsubFP_Disp(5)
          blnOK = False
        Case 2
          With gobjCommDB
            If .FncGET_MSG(22, 22) Then
              CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
          End With
          CntFP.cntsubFP_Disp(5)
          blnOK = False
        Case 3
          blnOK = False
      End Select
    End With

    Return blnOK
  End Function

  Private Function FncCSV_File_Cheak(ByVal strFile As String) As Boolean
    Dim blnOK As Boolean
    Dim intLineI As Integer
    Dim sr As StreamReader
    Dim strDATA_WK As String
    Dim strData() As String

    sr = New StreamReader(strFile, System.Text.Encoding.Default)

    blnOK = True
    intLineI = 0

    Do While (sr.Peek() <> -1)
      intLineI = intLineI + 1

      strDATA_WK = sr.ReadLine()
      strData = Split(strDATA_WK, ",")

      If gint1LineFlag > 0 And intLineI = 1 Then
        '1行目
        If gstr種別 = "" Then
          'チェックしない
        ElseIf strData(0).Trim = gstr種別.Trim Then
        Else
          MsgBox("ファイルの種別が違います。")
          blnOK = False
          Exit Do

        End If

      End If
      If intLineI = 1 Then
        If gint1LineFlag > 0 Or gint2LineFlag > 0 Then
          'チェックしない
        ElseIf strData.Length < gintMax_colam Then
          MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & _
                                    "行番号 : " & Format(intLineI, "#0") & vbCrLf & _
                                    "カラムが : " & Format(strData.Length, "#0") & " カラムしかありません。")
          blnOK = False
          Exit Do
        End If
      End If

      If intLineI = 2 Then
        If gint1LineFlag > 0 And gint2LineFlag > 0 Then
          'チェックしない
        ElseIf strData.Length < gintMax_colam Then
          MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & _
                                    "行番号 : " & Format(intLineI, "#0") & vbCrLf & _
                                    "カラムが : " & Format(strData.Length, "#0") & " カラムしかありません。")
          blnOK = False
          Exit Do
        End If
      End If

      If intLineI > 2 Then
        If strData.Length < gintMax_colam Then
          MsgBox("ファイルフォーマットエラーがありました" & vbCrLf & vbCrLf & _
                                    "行番号 : " & Format(intLineI, "#0") & vbCrLf & _
                                    "カラムが : " & Format(strData.Length, "#0") & " カラムしかありません。")
          blnOK = False
          Exit Do
        End If
      End If

    Loop
    sr.Close()


    If blnOK Then
      gstrCSV_File_Name = strFile

      If gint1LineFlag > 0 Then
        intLineI = intLineI - 1
      End If
      If gint2LineFlag > 0 Then
        intLineI = intLineI - 1
      End If

      ' A file that holds only its type and header lines leaves a count below 1 and is rejected as
      ' having no data.
      If intLineI < 1 Then
        MsgBox("有効なデーターがありません。")
        blnOK = False
      Else
        gstrCSV_File_Co = intLineI
      End If
    End If

    Return blnOK
  End Function
  Private Function FncCSV読込処理(ByVal strFile As String) As Boolean
    Dim blnOK As Boolean
    Dim sr As StreamReader
    Dim strDATA As String
    Dim strDataS() As String
    Dim intLine As Integer
    Dim intLine_Crite As Integer

    blnOK = True

    sr = New StreamReader(strFile, System.Text.Encoding.Default)

    gintOK_Co = 0
    gintNG_Co = 0

    intLine = 0
    intLine_Crite = 0

    ' Resizing to a single slot drops every record of an earlier read; slot 0 stays unused.
    ReDim gudtKMF(0)
    ' The progress maximum comes from lblRead_Co. F10 is switched on only by a successful F11,
    ' which fills that label with a number.
    CntFP.mcntFPintPbar(0) = CInt(lblRead_Co.Text.Trim)
    CntFP.mcntFPintPbar(1) = 0
    CntFP.cntsubFP_Disp(6)

    Try
      Do While (sr.Peek() <> -1)
        strDATA = sr.ReadLine()

        strDataS = Split(strDATA, ",")


        intLine = intLine + 1
        If intLine = 1 Then
          If gint1LineFlag > 0 Or gint2LineFlag > 0 Then
            'チェックしない
          Else
            intLine_Crite = intLine_Crite + 1

            If FncCSV_Data_処理(strDATA, intLine_Crite) = False Then
              blnOK = False
              Exit Do
            End If

          End If
        End If

        If intLine = 2 Then
          If gint1LineFlag > 0 And gint2LineFlag > 0 Then
            'チェックしない
          Else
            intLine_Crite = intLine_Crite + 1
            If FncCSV_Data_処理(strDATA, intLine_Crite) = False Then
              blnOK = False
              Exit Do
            End If
          End If
        End If

        If intLine > 2 Then
          intLine_Crite = intLine_Crite + 1
          If FncCSV_Data_処理(strDATA, intLine_Crite) = False Then
            blnOK = False
            Exit Do
          End If
        End If

        ' The count labels repaint only on every 100th line; the caller shows the final totals.
        If intLine Mod 100 = 0 Then
          lblOK_Co.Text = Format(gintOK_Co, "#,##0")
          lblNG_Co.Text = Format(gintNG_Co, "#,##0")

          lblOK_Co.Refresh()
          lblNG_Co.Refresh()
        End If
        CntFP.mcntFPintPbar(1) = intLine_Crite
        CntFP.cntsubFP_Disp(6)

      Loop
    Finally
      sr.Close()
    End Try


    Return blnOK
  End Function
  ''' <summary>
  ''' Parses one line into record intLine. It grows the array while keeping earlier records, resets
  ''' the record to defaults and walks the CSV columns. For each column index it looks for enabled
  ''' items 2 to 80 whose column number equals the index plus one, so index 0 feeds the customer
  ''' code in the default layout. It relies on the format check having confirmed at least
  ''' gintMax_colam fields per line. The good and rejected counters then rise by the record's error
  ''' flag.
  ''' </summary>
  Private Function FncCSV_Data_処理(ByVal strData As String, ByVal intLine As Integer) As Boolean
    Dim blnOK As Boolean
    Dim strDataS() As String
    Dim intCRI1, intXml_DATA As Integer

    blnOK = True

    ReDim Preserve gudtKMF(intLine)

    Call SubGobjSyohn_New(intLine)

    strDataS = Split(strData, ",")
    ' A column with no enabled item is ignored, and two items that point at the same column both
    ' receive its value.
    For intCRI1 = 0 To gintMax_colam - 1
      For intXml_DATA = 2 To 80
        If gudt項目Data(intXml_DATA).intFlag = 1 Then
          If gudt項目Data(intXml_DATA).intColam = intCRI1 + 1 Then

            If FncFncCSV_Data_Check_Main(intLine, intXml_DATA, strDataS(intCRI1)) Then
              'OK
            Else
              blnOK = False
              Exit For
            End If
          End If
        End If
      Next intXml_DATA
      If blnOK = False Then
        Exit For

      End If
    Next

    If gudtKMF(intLine).mintERR = 0 Then
      gintOK_Co = gintOK_Co + 1
    Else
      gintNG_Co = gintNG_Co + 1
    End If

    Return blnOK

  End Function

  ''' <summary>
  ''' Checks one field against its item's flags and stores it. The first failing test decides the
  ''' error suffix: (No) for an empty field, (N) for non-numeric text, (Z) for a forbidden zero and
  ''' (B) for a value that is too long. A rejected field is not stored, so the record keeps its
  ''' default for that field. The method returns True in every branch, so a bad field marks the
  ''' record without stopping the read.
  ''' </summary>
  Private Function FncFncCSV_Data_Check_Main(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean
    Dim blnOK As Boolean
    Dim intNumeric, intZero, intByte As Integer
    Dim strData_N As String

    blnOK = True

    strData_N = gudt項目Data(intXml).strName.Trim
    intNumeric = gudt項目Data(intXml).intNumeric
    intZero = gudt項目Data(intXml).intZero
    intByte = gudt項目Data(intXml).intByte

    ' Comparing a String with Nothing using = is also true for an empty string, so an empty column
    ' counts as missing.
    If strData = Nothing Then
      Call FncFncCSV_Data_Set(intLine, 90, "1")
      Call FncFncCSV_Data_Set(intLine, 91, strData_N & "(No)")

    ElseIf FncNumeric_check(strData, intNumeric) Then
      If FncZero_check(strData, intZero, intNumeric) Then
        If FncByte_check(strData, intByte, intNumeric) Then
          Call FncFncCSV_Data_Set(intLine, intXml, strData)
        Else
          Call FncFncCSV_Data_Set(intLine, 90, "1")
          Call FncFncCSV_Data_Set(intLine, 91, strData_N & "(B)")
        End If
      Else
        Call FncFncCSV_Data_Set(intLine, 90, "1")
        Call FncFncCSV_Data_Set(intLine, 91, strData_N & "(Z)")
      End If
    Else
      Call FncFncCSV_Data_Set(intLine, 90, "1")
      Call FncFncCSV_Data_Set(intLine, 91, strData_N & "(N)")

    End If

    Return blnOK
  End Function



  ''' <summary>
  ''' Only items whose numeric flag is 1 are tested, using IsNumeric; all other items accept any
  ''' text.
  ''' </summary>
  Private Function FncNumeric_check(ByVal strData As String, ByVal intNumeric As Integer) As Boolean
    Dim blnOK As Boolean
    blnOK = True
    If intNumeric = 1 Then
      If IsNumeric(strData) Then
      Else
        blnOK = False
      End If
    End If

    Return blnOK
  End Function
  ''' <summary>
  ''' Rejects zero only when both the numeric flag and the zero flag are 1. A value of "000"
  ''' therefore fails for the customer code and card items of the default layout.
  ''' </summary>
  Private Function FncZero_check(ByVal strData As String, ByVal intZero As Integer, ByVal intNumeric As Integer) As Boolean
    Dim blnOK As Boolean
    blnOK = True
    If intNumeric = 1 AndAlso intZero = 1 AndAlso CLng(strData) = 0 Then
      blnOK = False
    End If
    Return blnOK
  End Function
  ''' <summary>
  ''' The size limit counts bytes for text items and digits for numeric items. Text is measured in
  ''' Shift_JIS bytes, where a full-width character takes two bytes, so the default 30-byte name
  ''' allows 15 full-width characters. A numeric item with limit n may not exceed 10^n - 1, so limit
  ''' 5 allows values up to 99999.
  ''' </summary>
  Private Function FncByte_check(ByVal strData As String, ByVal intByte As Integer, ByVal intnumeric As Integer) As Boolean

    Dim blnOK As Boolean
    Dim bytLen As Integer
    Dim lngData As Long
    Dim lngData_K As Long

    blnOK = True

    If intnumeric = 0 Then
      bytLen = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strData)
      If bytLen > intByte Then
        blnOK = False
      End If
    Else
      lngData_K = CLng(Math.Pow(10, intByte) - 1)

      lngData = CLng(strData)
      If lngData > lngData_K Then
        blnOK = False
      End If

    End If


    Return blnOK
  End Function

  ''' <summary>
  ''' Stores one checked value into record intLine by item number, converting the trimmed text to
  ''' the member's type. Some items also look their value up when their check flag is 1. The code
  ''' items (sex, marriage, the three sending flags and the credit flag) test their allowed values
  ''' whatever the flag says. Each failure sets the error flag and appends ",caption(detail)" to the
  ''' error text, so one record can collect several errors.
  ''' </summary>
  Private Function FncFncCSV_Data_Set(ByVal intLine As Integer, ByVal intXml As Integer, ByVal strData As String) As Boolean
    Dim blnOK As Boolean
    Dim strData_N As String
    Dim intCheck As Integer

    blnOK = True
    strData_N = ""
    intCheck = 0

    ' Item numbers 90 and above only mark errors and have no layout entry, so their caption stays
    ' empty and their check flag stays 0.
    If intXml < 90 Then
      strData_N = gudt項目Data(intXml).strName.Trim
      intCheck = gudt項目Data(intXml).intCheck
    End If

    With gudtKMF(intLine)

      Select Case intXml
        Case 2  '顧客
          .mlngCD = strData.Trim
        Case 3  'カード
          .mlngCCD = strData.Trim
        Case 4  '名前
          .mstrNM = strData.Trim
        Case 5  'カナ氏名
          .mstrKANA = strData.Trim
        Case 6  '電話番号
          .mstrTEL = strData.Trim
        Case 7  '携帯番号
          .mstrKEITAI = strData.Trim
        Case 8  'ＦＡＸ番号
          .mstrFAX = strData.Trim
        Case 9  'メール番号
          .mstrMAIL = strData.Trim
        Case 10  'メール番号１
          .mstrMAIL1 = strData.Trim
        Case 11  '郵便番号
          .mstrZIPCD = strData.Trim
        Case 12  '住所１
          .mstrADDR1 = strData.Trim
        Case 13  '住所２
          .mstrADDR2 = strData.Trim
        Case 14  '住所３
          .mstrADDR3 = strData.Trim
        Case 15  '顧客親番号
          .mlngOYACD = strData.Trim
          ' A code of 0 passes, because FncKMF_Check skips it; the store, staff and name-code
          ' checks pass 0 in the same way.
          If intCheck = 1 Then
            If FncKMF_Check(.mlngOYACD) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mlngOYACD & ")"
            End If
          End If
        Case 16  '加入店舗
          .mintTENPO = strData.Trim
          If intCheck = 1 Then
            If FncTenpo_Check(.mintTENPO) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintTENPO & ")"
            End If
          End If
        Case 17  '担当者
          .mlngTANTO = strData.Trim
          If intCheck = 1 Then
            If FncTanto_Check(.mlngTANTO) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mlngTANTO & ")"
            End If
          End If
        Case 18  '紹介者
          .mlngSYOKAISYA = strData.Trim
          If intCheck = 1 Then
            If FncKMF_Check(.mlngSYOKAISYA) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mlngSYOKAISYA & ")"
            End If
          End If
        Case 19  '入会日付
          .mintNYUKAI = strData.Trim
          If intCheck = 1 Then
            If FncDate_Check(.mintNYUKAI) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If
        Case 20  '性別
          .mintSEX = strData.Trim
          ' Sex and marriage must be 1 or 2, so a 0 in the file marks the record even though 0 is
          ' the default.
          If .mintSEX = 1 Or .mintSEX = 2 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 21   '結婚
          .mintMARR = strData.Trim
          If .mintMARR = 1 Or .mintMARR = 2 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 22  '生年月日
          .mintTYMD = strData.Trim
          If intCheck = 1 Then
            If FncDate_Check(.mintTYMD) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If
        Case 23  '職業
          .mintSYKGYO = strData.Trim
        Case 24  '地区
          .mintCHIKU = strData.Trim
        Case 25  'ランク
          .mintRANK = strData.Trim
        Case 26  '自由１
          .mintSKUBN1 = strData.Trim
          If intCheck = 1 Then
            ' Free items 1 to 6 use name-code main keys 91 to 96, with the value as the sub key.
            If FncSName_Check(91, .mintSKUBN1) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN1 & ")"
            End If
          End If
        Case 27   '自由２
          .mintSKUBN2 = strData.Trim
          If intCheck = 1 Then
            If FncSName_Check(92, .mintSKUBN2) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN2 & ")"
            End If
          End If
        Case 28  '自由３
          .mintSKUBN3 = strData.Trim
          If intCheck = 1 Then
            If FncSName_Check(93, .mintSKUBN3) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN3 & ")"
            End If
          End If
        Case 29  '自由４
          .mintSKUBN4 = strData.Trim
          If intCheck = 1 Then
            If FncSName_Check(94, .mintSKUBN4) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN4 & ")"
            End If
          End If
        Case 30  '自由５
          .mintSKUBN5 = strData.Trim
          If intCheck = 1 Then
            If FncSName_Check(95, .mintSKUBN5) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN5 & ")"
            End If
          End If
        Case 31 '自由６
          .mintSKUBN6 = strData.Trim
          If intCheck = 1 Then
            If FncSName_Check(96, .mintSKUBN6) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mintSKUBN6 & ")"
            End If
          End If
        ' The purchase history, DM and mail flags accept only 0 or 1.
        Case 32 '買上履歴
          .mintMEIFLG = strData.Trim
          If .mintMEIFLG = 0 Or .mintMEIFLG = 1 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 33 'ＤＭ送付
          .mintDMFLG = strData.Trim
          If .mintDMFLG = 0 Or .mintDMFLG = 1 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 34 'メール送付
          .mintMAILFLG = strData.Trim
          If .mintMAILFLG = 0 Or .mintMAILFLG = 1 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 35  '売価区分
          .mintBKKUBN = strData.Trim
        Case 36  '売掛フラグ
          .mintKAKFLG = strData.Trim
          If .mintKAKFLG = 0 Or .mintKAKFLG = 1 Then
          Else
            .mintERR = 1
            .mstrErr = .mstrErr & "," & strData_N & "(C)"
          End If
        Case 37  '売掛親
          .mlngUOYACD = strData.Trim
          If intCheck = 1 Then
            If FncKMF_Check(.mlngUOYACD) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(" & .mlngUOYACD & ")"
            End If
          End If
        Case 38  '限度額
          ' The credit limit is converted with CInt, so a decimal value is rounded to a whole
          ' number.
          .mdecGENDO = CInt(strData.Trim)
        Case 39  '締日１
          .mintSIME1 = strData.Trim
        Case 40   '入金１
          .mintSITE1 = strData.Trim
        Case 41  '締日２
          .mintSIME2 = strData.Trim
        Case 42  '入金２
          .mintSITE2 = strData.Trim
        Case 43  '締日３
          .mintSIME3 = strData.Trim
        Case 44   '入金３
          .mintSITE3 = strData.Trim
        Case 45  '締日４
          .mintSIME4 = strData.Trim
        Case 46  '入金４
          .mintSITE4 = strData.Trim
        Case 47  '得意先区分
          .mintKYAKUKUBN = strData.Trim
        Case 48  '最終売上
          .mintUDATE = strData.Trim
          If intCheck = 1 Then
            ' The last-sale date is tested only when its check flag is 1. The default layout gives
            ' this item 2, so the date test is skipped there.
            If FncDate_Check(.mintUDATE) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If
        Case 49  '最終ポイント日
          .mintPDATE = strData.Trim
          If intCheck = 1 Then
            If FncDate_Check(.mintPDATE) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If
        Case 50  '最終ポイント
          .mintPOINT = strData.Trim
        Case 51  '備考
          .mstrMEMO = strData.Trim
        Case 52  '最終ポイント時間
          .mintPTIME = strData.Trim
        Case 53  '削除日付
          .mintDELDATE = strData.Trim
          If intCheck = 1 Then
            If FncDate_Check(.mintDELDATE) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If
        Case 54  '顧客ポイントランク
          .mintPRANK = strData.Trim

        ' The valid-date item is number 56; no item 55 is mapped here.
        Case 56  '有効日付
          .mintYukoDate = strData.Trim
          If intCheck = 1 Then
            If FncDate_Check(.mintYukoDate) = False Then
              .mintERR = 1
              .mstrErr = .mstrErr & "," & strData_N & "(DATE)"
            End If
          End If

        ' Items 90 and 91 are raised by the checks in FncFncCSV_Data_Check_Main.
        Case 90
          .mintERR = 1
        Case 91
          .mstrErr = .mstrErr & "," & strData

      End Select

    End With

    Return blnOK

  End Function

  ''' <summary>
  ''' Resets the listed members of record intLine: numbers to 0, text to a single space, and the
  ''' error flag and error text to 0 and a single space. Items that the layout leaves disabled keep
  ''' these values, and F12 writes them as they are.
  ''' </summary>
  Private Sub SubGobjSyohn_New(ByVal intLine As Integer)
    Dim intI As Integer

    intI = intLine

    gudtKMF(intI).mintKAISYA = 0
    gudtKMF(intI).mlngCD = 0
    gudtKMF(intI).mlngCCD = 0
    gudtKMF(intI).mstrNM = " "
    gudtKMF(intI).mstrKANA = " "
    gudtKMF(intI).mstrTEL = " "
    gudtKMF(intI).mstrKEITAI = " "
    gudtKMF(intI).mstrFAX = " "
    gudtKMF(intI).mstrMAIL = " "
    gudtKMF(intI).mstrMAIL1 = " "
    gudtKMF(intI).mstrZIPCD = " "
    gudtKMF(intI).mstrADDR1 = " "
    gudtKMF(intI).mstrADDR2 = " "
    gudtKMF(intI).mstrADDR3 = " "
    gudtKMF(intI).mlngOYACD = 0
    gudtKMF(intI).mintTENPO = 0
    gudtKMF(intI).mlngTANTO = 0
    gudtKMF(intI).mlngSYOKAISYA = 0
    gudtKMF(intI).mintNYUKAI = 0
    gudtKMF(intI).mintSEX = 0
    gudtKMF(intI).mintMARR = 0
    gudtKMF(intI).mintTYMD = 0
    gudtKMF(intI).mintSYKGYO = 0
    gudtKMF(intI).mintCHIKU = 0
    gudtKMF(intI).mintRANK = 0
    gudtKMF(intI).mintSKUBN1 = 0
    gudtKMF(intI).mintSKUBN2 = 0
    gudtKMF(intI).mintSKUBN3 = 0
    gudtKMF(intI).mintSKUBN4 = 0
    gudtKMF(intI).mintSKUBN5 = 0
    gudtKMF(intI).mintSKUBN6 = 0
    gudtKMF(intI).mintMEIFLG = 0
    gudtKMF(intI).mintDMFLG = 0
    gudtKMF(intI).mintMAILFLG = 0
    gudtKMF(intI).mintBKKUBN = 0
    gudtKMF(intI).mintKAKFLG = 0
    gudtKMF(intI).mlngUOYACD = 0
    gudtKMF(intI).mdecGENDO = 0
    gudtKMF(intI).mintSIME1 = 0
    gudtKMF(intI).mintSITE1 = 0
    gudtKMF(intI).mintSIME2 = 0
    gudtKMF(intI).mintSITE2 = 0
    gudtKMF(intI).mintSIME3 = 0
    gudtKMF(intI).mintSITE3 = 0
    gudtKMF(intI).mintSIME4 = 0
    gudtKMF(intI).mintSITE4 = 0
    gudtKMF(intI).mintKYAKUKUBN = 0
    gudtKMF(intI).mintUDATE = 0
    gudtKMF(intI).mintPDATE = 0
    gudtKMF(intI).mintPOINT = 0
    gudtKMF(intI).mstrMEMO = " "
    gudtKMF(intI).mintDELDATE = 0
    gudtKMF(intI).mintPTIME = 0
    gudtKMF(intI).mintPRANK = 0
    gudtKMF(intI).mintERR = 0
    gudtKMF(intI).mstrErr = " "

  End Sub

#Region "画面追加項目Xml定義"
  ''' <summary>
  ''' Picks the layout file and loads it. With system type 1, a file in the CSV import folder takes
  ''' precedence over the one in the application folder. A missing file is replaced by the default
  ''' layout, which is written to the chosen path and converted. An unreadable file shows a stored
  ''' message and closes the form, which the Shown handler detects. After a successful read the
  ''' globals match mXml画面定義.
  ''' </summary>
  Private Sub subXml_画面定義_Read()
    Dim sr As StreamReader

    If gobjCommDB.gintSYS_TYPE = 1 Then
      mstrXml画面定義_File = gstrIniCSV_READ_PATH & "\MT1080_顧客CSV取込.Xml"
      If System.IO.File.Exists(mstrXml画面定義_File) = False Then
        ' The fallback sets the application-folder path, so a default layout written below goes
        ' there rather than to the import folder.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
      End If
    Else

      mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
    End If

    If System.IO.File.Exists(mstrXml画面定義_File) Then

      sr = New StreamReader(mstrXml画面定義_File, Shift_JIS)

      Try
        mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)

        sr.Close()

        ' The conversion runs inside the Try. A layout line with too few fields or a non-numeric
        ' flag therefore also lands in the Catch and closes the form.
        Call subXml_to_項目Data()

      Catch ex As Exception

        With gobjCommDB
          If .FncGET_MSG(90, 90) Then
            MsgBox(.mstrMsg_1)
          End If
        End With
        sr.Close()
        Close()
        Exit Sub
      End Try
    Else

      Call subXML_NoFile()
      Call subXml_to_項目Data()

    End If

  End Sub
  ''' <summary>
  ''' Builds the default layout and saves it with the same serializer and encoding the reader uses.
  ''' Each item line reads: dummy, caption, enabled flag, column, check flag, numeric flag, zero
  ''' flag, size. The customer line, for example, asks for a non-zero number of at most 13 digits in
  ''' column 1. The number in each trailing comment is the item number its line fills.
  ''' </summary>
  Private Sub subXML_NoFile()
    Dim Ws As System.IO.StreamWriter


    mXml画面定義.Xml名称 = "Dummy       ,Name                       ,Flag,col,Check,Num,Zero,Byte,,"
    ' The column field of the title line, 14 here, becomes item 0's column number and so names the
    ' master that the staff lookup opens.
    mXml画面定義.Xmlタイトル = "Dummy   ,   顧客ＣＳＶ取込  処理    ,0001,014,00000,000,0000,0000,,"
    ' Flag 1 on this line says the file starts with a type line.
    mXml画面定義.Xml種別 = "Dummy       ,                           ,0001,000,00000,000,0000,0000,,"

    ' Flag 1 here says a header line follows; this flag is the only field read from the line.
    mXml画面定義.Xmlヘダー = "Dummy     ,                       顧客,0001,000,00000,000,0000,0000,,"
    mXml画面定義.Xml顧客 = "Dummy       ,                       顧客,0001,001,00001,001,0001,0013,,"      '2
    mXml画面定義.Xmlカード = "Dummy     ,                     カード,0001,002,00001,001,0001,0013,,"      '3
    mXml画面定義.Xml名前 = "Dummy       ,                     顧客名,0001,003,00000,000,0000,0030,,"      '4
    mXml画面定義.Xmlカナ = "Dummy       ,                   カナ氏名,0001,004,00000,000,0000,0020,,"      '5
    mXml画面定義.Xml電話 = "Dummy       ,                   電話番号,0001,005,00000,000,0000,0015,,"      '6
    mXml画面定義.Xml携帯 = "Dummy       ,                   携帯番号,0001,006,00000,000,0000,0015,,"      '7
    mXml画面定義.Xmlファックス = "Dummy ,            ＦＡＸ番号,0001,007,00000,000,0000,0015,,"      '8
    mXml画面定義.Xmlメール1 = "Dummy    ,                 メール番号,0001,008,00000,000,0000,0050,,"      '9
    mXml画面定義.Xmlメール2 = "Dummy    ,               メール番号１,0001,009,00000,000,0000,0050,,"      '10
    mXml画面定義.Xml郵便 = "Dummy       ,                 　郵便番号,0001,010,00000,000,0000,0008,,"      '11
    mXml画面定義.Xml住所1 = "Dummy      ,                     住所１,0001,011,00000,000,0000,0050,,"      '12
    mXml画面定義.Xml住所2 = "Dummy      ,                  　 住所２,0001,012,00000,000,0000,0050,,"      '13
    mXml画面定義.Xml住所3 = "Dummy      ,                  　 住所３,0001,013,00000,000,0000,0050,,"      '14
    mXml画面定義.Xml顧客親 = "Dummy     ,                 顧客親番号,0001,014,00000,001,0000,0013,,"      '15
    mXml画面定義.Xml加入店 = "Dummy     ,                   加入店舗,0001,015,00001,001,0000,0005,,"      '16
    mXml画面定義.Xml担当者 = "Dummy     ,                     担当者,0001,016,00001,001,0000,0013,,"      '17
    mXml画面定義.Xml紹介者 = "Dummy     ,                   　紹介者,0001,017,00001,001,0000,0013,,"      '18
    mXml画面定義.Xml入会 = "Dummy       ,                   入会日付,0001,018,00001,001,0000,0008,,"      '19
    mXml画面定義.Xml性別 = "Dummy       ,                    　 性別,0001,019,00000,001,0000,0001,,"      '20
    mXml画面定義.Xml結婚 = "Dummy       ,           　　　　　　結婚,0001,020,00000,001,0000,0001,,"      '21
    mXml画面定義.Xml生年 = "Dummy       ,           　　　　生年月日,0001,021,00000,001,0000,0008,,"      '22
    mXml画面定義.Xml職業 = "Dummy       ,                     　職業,0001,022,00000,001,0000,0004,,"      '23
    mXml画面定義.Xml地区 = "Dummy       ,                   　　地区,0001,023,00000,001,0000,0005,,"      '24
    mXml画面定義.Xmlランク = "Dummy     ,                     ランク,0001,024,00000,001,0000,0002,,"      '25
    mXml画面定義.Xml自由1 = "Dummy      ,                   　自由１,0001,025,00000,001,0000,0004,,"      '26
    mXml画面定義.Xml自由2 = "Dummy      ,                     自由２,0001,026,00000,001,0000,0004,,"      '27
    mXml画面定義.Xml自由3 = "Dummy      ,                   　自由３,0001,027,00000,001,0000,0004,,"      '28
    mXml画面定義.Xml自由4 = "Dummy      ,                     自由４,0001,028,00000,001,0000,0004,,"      '29
    mXml画面定義.Xml自由5 = "Dummy      ,                     自由５,0001,029,00000,001,0000,0004,,"      '30
    mXml画面定義.Xml自由6 = "Dummy      ,            　　　　 自由６,0001,030,00000,001,0000,0004,,"      '31
    mXml画面定義.Xml買上履歴 = "Dummy   ,                   買上履歴,0001,031,00000,001,0000,0001,,"      '32
    mXml画面定義.XmlDM送付 = "Dummy     ,       　          ＤＭ送付,0001,032,00000,001,0000,0001,,"      '33
    mXml画面定義.Xmlメー送付 = "Dummy   ,                 メール送付,0001,033,00000,001,0000,0001,,"      '34
    mXml画面定義.Xml売価区分 = "Dummy   ,                   売価区分,0001,034,00000,001,0000,0001,,"      '35
    mXml画面定義.Xml売掛F = "Dummy      ,              　 売掛フラグ,0001,035,00000,001,0000,0001,,"      '36
    mXml画面定義.Xml売掛親 = "Dummy     ,          　　 　　　売掛親,0001,036,00000,001,0000,0013,,"      '37
    mXml画面定義.Xml限度額 = "Dummy     ,                     限度額,0001,037,00001,001,0000,0008,,"      '38
    mXml画面定義.Xml締日1 = "Dummy      ,                     締日１,0001,038,00000,001,0000,0002,,"      '39
    mXml画面定義.Xml入金1 = "Dummy      ,            　　　　 入金１,0001,039,00000,001,0000,0003,,"      '40
    mXml画面定義.Xml締日2 = "Dummy      ,                 　　締日２,0001,040,00000,001,0000,0002,,"      '41
    mXml画面定義.Xml入金2 = "Dummy      ,              　　　 入金２,0001,041,00000,001,0000,0003,,"      '42
    mXml画面定義.Xml締日3 = "Dummy      ,                     締日３,0001,042,00000,001,0000,0002,,"      '43
    mXml画面定義.Xml入金3 = "Dummy      ,                     入金３,0001,043,00000,001,0000,0003,,"      '44
    mXml画面定義.Xml締日4 = "Dummy      ,                     締日４,0001,044,00000,001,0000,0002,,"      '45
    mXml画面定義.Xml入金4 = "Dummy      ,                     入金４,0001,045,00000,001,0000,0003,,"      '46
    mXml画面定義.Xml得意先 = "Dummy     ,               　得意先区分,0001,046,00000,001,0000,0002,,"      '47
    mXml画面定義.Xml最終売上 = "Dummy   ,                   最終売上,0001,047,00002,001,0000,0008,,"      '48
    mXml画面定義.Xml最終ポ日 = "Dummy   ,             最終ポイント日,0001,048,00001,001,0000,0008,,"      '49
    mXml画面定義.Xml最終ポ = "Dummy     ,               最終ポイント,0001,049,00000,001,0000,0009,,"      '50
    mXml画面定義.Xml備考 = "Dummy       ,                       備考,0001,050,00000,000,0000,0060,,"      '51
    mXml画面定義.Xml最終ポ時 = "Dummy   ,           最終ポイント時間,0001,051,00001,001,0000,0008,,"      '52
    mXml画面定義.Xml削除日付 = "Dummy   ,  　             　削除日付,0001,052,00001,001,0000,0008,,"      '53
    mXml画面定義.Xml顧客ポラ = "Dummy   ,         顧客ポイントランク,0001,053,00000,001,0000,0008,,"      '54

    mXml画面定義.Xml有効 = "Dummy       ,                   有効日付,0001,055,00001,001,0000,0008,,"      '56

    ' These are the report header captions. The first field is skipped, so "ライン" becomes caption
    ' 1.
    mXml画面定義.Xml帳票ヘッダーA = "Dummy,ライン,顧客,名前,エラー内容,,,,,,,,,,,,,,,,,,,,,,,,,,,"

    mXml画面定義.Xmlプリンター = ""   '20140611

    ' The writer is opened with append False, so any existing file at the path is replaced.
    Ws = New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

    serializer.Serialize(Ws, mXml画面定義)
    Ws.Close()

  End Sub

  ''' <summary>
  ''' Turns the layout strings into the global item table gudt項目Data, the title, the type and header
  ''' flags, the maximum column and the report captions. Each item line is split on commas and
  ''' passed to sub各項目定義変換処理 with its fixed item number. The title line is converted as item 0,
  ''' which replaces the 14 set on the first line with the title's own column field.
  ''' </summary>
  Private Sub subXml_to_項目Data()
    Dim strXml(55) As String

    gudt項目Data(0).intColam = 14
    strXml = Split(mXml画面定義.Xml名称, ",")
    gstrMT1080Title = strXml(1).Trim

    strXml = Split(mXml画面定義.Xmlタイトル, ",")
    gHeaderTitle = strXml(1).Trim

    strXml = Split(mXml画面定義.Xml種別, ",")
    ' The third field is the flag, so "0001" converts to 1.
    gint1LineFlag = CInt(strXml(2))
    gstr種別 = strXml(1).Trim

    strXml = Split(mXml画面定義.Xmlヘダー, ",")
    gint2LineFlag = CInt(strXml(2))

    strXml = Split(mXml画面定義.Xmlタイトル, ",")
    Call sub各項目定義変換処理(strXml, 0)
    '***************************************

    gintMax_colam = 0

    ' gintMax_colam was reset just above, so after the items are converted it holds the largest
    ' column among enabled items. With the default layout that is 55, from the valid-date line.
    strXml = Split(mXml画面定義.Xml顧客, ",")
    Call sub各項目定義変換処理(strXml, 2)

    strXml = Split(mXml画面定義.Xmlカード, ",")
    Call sub各項目定義変換処理(strXml, 3)

    strXml = Split(mXml画面定義.Xml名前, ",")
    Call sub各項目定義変換処理(strXml, 4)

    strXml = Split(mXml画面定義.Xmlカナ, ",")
    Call sub各項目定義変換処理(strXml, 5)

    strXml = Split(mXml画面定義.Xml電話, ",")
    Call sub各項目定義変換処理(strXml, 6)

    strXml = Split(mXml画面定義.Xml携帯, ",")
    Call sub各項目定義変換処理(strXml, 7)

    strXml = Split(mXml画面定義.Xmlファックス, ",")
    Call sub各項目定義変換処理(strXml, 8)

    strXml = Split(mXml画面定義.Xmlメール1, ",")
    Call sub各項目定義変換処理(strXml, 9)

    strXml = Split(mXml画面定義.Xmlメール2, ",")
    Call sub各項目定義変換処理(strXml, 10)

    strXml = Split(mXml画面定義.Xml郵便, ",")
    Call sub各項目定義変換処理(strXml, 11)

    strXml = Split(mXml画面定義.Xml住所1, ",")
    Call sub各項目定義変換処理(strXml, 12)

    strXml = Split(mXml画面定義.Xml住所2, ",")
    Call sub各項目定義変換処理(strXml, 13)

    strXml = Split(mXml画面定義.Xml住所3, ",")
    Call sub各項目定義変換処理(strXml, 14)

    strXml = Split(mXml画面定義.Xml顧客親, ",")
    Call sub各項目定義変換処理(strXml, 15)

    strXml = Split(mXml画面定義.Xml加入店, ",")
    Call sub各項目定義変換処理(strXml, 16)

    strXml = Split(mXml画面定義.Xml担当者, ",")
    Call sub各項目定義変換処理(strXml, 17)

    strXml = Split(mXml画面定義.Xml紹介者, ",")
    Call sub各項目定義変換処理(strXml, 18)

    strXml = Split(mXml画面定義.Xml入会, ",")
    Call sub各項目定義変換処理(strXml, 19)

    strXml = Split(mXml画面定義.Xml性別, ",")
    Call sub各項目定義変換処理(strXml, 20)

    strXml = Split(mXml画面定義.Xml結婚, ",")
    Call sub各項目定義変換処理(strXml, 21)

    strXml = Split(mXml画面定義.Xml生年, ",")
    Call sub各項目定義変換処理(strXml, 22)

    strXml = Split(mXml画面定義.Xml職業, ",")
    Call sub各項目定義変換処理(strXml, 23)

    strXml = Split(mXml画面定義.Xml地区, ",")
    Call sub各項目定義変換処理(strXml, 24)

    strXml = Split(mXml画面定義.Xmlランク, ",")
    Call sub各項目定義変換処理(strXml, 25)

    strXml = Split(mXml画面定義.Xml自由1, ",")
    Call sub各項目定義変換処理(strXml, 26)

    strXml = Split(mXml画面定義.Xml自由2, ",")
    Call sub各項目定義変換処理(strXml, 27)

    strXml = Split(mXml画面定義.Xml自由3, ",")
    Call sub各項目定義変換処理(strXml, 28)

    strXml = Split(mXml画面定義.Xml自由4, ",")
    Call sub各項目定義変換処理(strXml, 29)
    strXml = Split(mXml画面定義.Xml自由5, ",")
    Call sub各項目定義変換処理(strXml, 30)
    strXml = Split(mXml画面定義.Xml自由6, ",")
    Call sub各項目定義変換処理(strXml, 31)
    strXml = Split(mXml画面定義.Xml買上履歴, ",")
    Call sub各項目定義変換処理(strXml, 32)
    strXml = Split(mXml画面定義.XmlDM送付, ",")
    Call sub各項目定義変換処理(strXml, 33)
    strXml = Split(mXml画面定義.Xmlメー送付, ",")
    Call sub各項目定義変換処理(strXml, 34)
    strXml = Split(mXml画面定義.Xml売価区分, ",")
    Call sub各項目定義変換処理(strXml, 35)
    strXml = Split(mXml画面定義.Xml売掛F, ",")
    Call sub各項目定義変換処理(strXml, 36)
    strXml = Split(mXml画面定義.Xml売掛親, ",")
    Call sub各項目定義変換処理(strXml, 37)
    strXml = Split(mXml画面定義.Xml限度額, ",")
    Call sub各項目定義変換処理(strXml, 38)
    strXml = Split(mXml画面定義.Xml締日1, ",")
    Call sub各項目定義変換処理(strXml, 39)
    strXml = Split(mXml画面定義.Xml入金1, ",")
    Call sub各項目定義変換処理(strXml, 40)
    strXml = Split(mXml画面定義.Xml締日2, ",")
    Call sub各項目定義変換処理(strXml, 41)
    strXml = Split(mXml画面定義.Xml入金2, ",")
    Call sub各項目定義変換処理(strXml, 42)
    strXml = Split(mXml画面定義.Xml締日3, ",")
    Call sub各項目定義変換処理(strXml, 43)
    strXml = Split(mXml画面定義.Xml入金3, ",")
    Call sub各項目定義変換処理(strXml, 44)
    strXml = Split(mXml画面定義.Xml締日4, ",")
    Call sub各項目定義変換処理(strXml, 45)
    strXml = Split(mXml画面定義.Xml入金4, ",")
    Call sub各項目定義変換処理(strXml, 46)

    strXml = Split(mXml画面定義.Xml得意先, ",")
    Call sub各項目定義変換処理(strXml, 47)

    strXml = Split(mXml画面定義.Xml最終売上, ",")
    Call sub各項目定義変換処理(strXml, 48)

    strXml = Split(mXml画面定義.Xml最終ポ日, ",")
    Call sub各項目定義変換処理(strXml, 49)

    strXml = Split(mXml画面定義.Xml最終ポ, ",")
    Call sub各項目定義変換処理(strXml, 50)

    strXml = Split(mXml画面定義.Xml備考, ",")
    Call sub各項目定義変換処理(strXml, 51)

    strXml = Split(mXml画面定義.Xml最終ポ時, ",")
    Call sub各項目定義変換処理(strXml, 52)

    strXml = Split(mXml画面定義.Xml削除日付, ",")
    Call sub各項目定義変換処理(strXml, 53)

    strXml = Split(mXml画面定義.Xml顧客ポラ, ",")
    Call sub各項目定義変換処理(strXml, 54)

    strXml = Split(mXml画面定義.Xml有効, ",")
    Call sub各項目定義変換処理(strXml, 56)

    strXml = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
    Call sub帳票ヘッダー項目定義変換処理(strXml, 0)

    '20140611
    gstrPrinterNm = mXml画面定義.Xmlプリンター

  End Sub

  ''' <summary>
  ''' Copies the eight fields of one item line into gudt項目Data(intI). The item is marked valid in
  ''' gobjKmf when its flag is non-zero, since the Integer converts to True. The line must have at
  ''' least eight fields, with numeric text in fields 3 to 8, or CInt throws.
  ''' </summary>
  Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
    Dim intXml As Integer
    intXml = intI
    gudt項目Data(intXml).strDummy = strData(0)
    gudt項目Data(intXml).strName = strData(1)
    gudt項目Data(intXml).intFlag = CInt(strData(2))
    gobjKmf.mbln有効(intI) = gudt項目Data(intXml).intFlag
    gudt項目Data(intXml).intColam = CInt(strData(3))
    gudt項目Data(intXml).intCheck = CInt(strData(4))
    gudt項目Data(intXml).intNumeric = CInt(strData(5))
    gudt項目Data(intXml).intZero = CInt(strData(6))
    gudt項目Data(intXml).intByte = CInt(strData(7))

    ' Only enabled items raise the column minimum that the format check enforces.
    If gudt項目Data(intXml).intFlag > 0 Then
      If gudt項目Data(intXml).intColam > gintMax_colam Then
        gintMax_colam = gudt項目Data(intXml).intColam
      End If
    End If

  End Sub

  Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)


  End Sub

  ''' <summary>
  ''' Copies fields 1 to 30 of a caption line into one report header entry. Field 0 is skipped, and
  ''' the line needs at least 31 fields.
  ''' </summary>
  Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
    Dim intXml As Integer

    intXml = intI

    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm1 = strData(1)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm2 = strData(2)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm3 = strData(3)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm4 = strData(4)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm5 = strData(5)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm6 = strData(6)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm7 = strData(7)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm8 = strData(8)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm9 = strData(9)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm10 = strData(10)

    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm11 = strData(11)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm12 = strData(12)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm13 = strData(13)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm14 = strData(14)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm15 = strData(15)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm16 = strData(16)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm17 = strData(17)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm18 = strData(18)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm19 = strData(19)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm20 = strData(20)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm21 = strData(21)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm22 = strData(22)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm23 = strData(23)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm24 = strData(24)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm25 = strData(25)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm26 = strData(26)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm27 = strData(27)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm28 = strData(28)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm29 = strData(29)
    gudt帳票ヘッダー項目Data(intXml).mstrHeaderNm30 = strData(30)

  End Sub

  ''' <summary>
  ''' Loads the four lookup tables that validation uses. Each call adds key columns, so a second
  ''' call on the same tables would fail on the duplicate column name.
  ''' </summary>
  Private Sub SubDataTable_set()
    SubDataTable_Tenpo()
    SubDataTable_bumon()
    SubDataTable_Tanto()
    SubDataTable_Sname()

  End Sub

  ''' <summary>
  ''' The key column type must match the key passed to Rows.Find: Int32 here for store codes, Int64
  ''' for staff codes, and two Int32 columns for name codes.
  ''' </summary>
  Private Sub SubDataTable_Tenpo()
    Dim dtc(0) As DataColumn

    dtc(0) = gdtbTenpo.Columns.Add("CD")
    dtc(0).DataType = Type.GetType("System.Int32")

    gdtbTenpo.PrimaryKey = dtc

    ' The helper fills the table for the configured company.
    With gobjTenpo
      .mintKAISYA = gintIni会社
      .fncSQL_DataTable_Index_Get(gdtbTenpo)
    End With
  End Sub

  Private Sub SubDataTable_bumon()
    Dim dtc(0) As DataColumn

    dtc(0) = gdtbBumon.Columns.Add("CD")
    dtc(0).DataType = Type.GetType("System.Int32")

    gdtbBumon.PrimaryKey = dtc

    With gobjBumon
      .mintKaisya = gintIni会社
      .fncSQL_DataTable_Index_Get(gdtbBumon)
    End With
  End Sub

  Private Sub SubDataTable_Tanto()
    Dim dtc(0) As DataColumn

    dtc(0) = gdtbTanto.Columns.Add("CD")
    dtc(0).DataType = Type.GetType("System.Int64")

    gdtbTanto.PrimaryKey = dtc

    With gobjTanto
      .mintKAISYA = gintIni会社
      .fncSQL_DataTable_Index_Get(gdtbTanto)
    End With
  End Sub
  Private Sub SubDataTable_Sname()
    Dim dtc(1) As DataColumn

    dtc(0) = gdtbSname.Columns.Add("Main")
    dtc(0).DataType = Type.GetType("System.Int32")

    dtc(1) = gdtbSname.Columns.Add("Sub")
    dtc(1).DataType = Type.GetType("System.Int32")

    gdtbSname.PrimaryKey = dtc

    With gobjSname
      .mintKaisya = gintIni会社
      .fncSQL_DataTable_Index_Get(gdtbSname)
    End With
  End Sub
  ''' <summary>
  ''' Finds a store code in the loaded table, treating 0 as not given and passing it. The other
  ''' Find-based checks below follow the same pattern, each with its own table and key shape.
  ''' </summary>
  Private Function FncTenpo_Check(ByVal intCD As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True

    If intCD = 0 Then

    Else

      intFind(0) = intCD

      dtw = gdtbTenpo.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If


    Return blnOK
  End Function
  Private Function FncBumon_Check(ByVal intCD As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True
    If intCD = 0 Then

    Else
      intFind(0) = intCD
      dtw = gdtbBumon.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If

    Return blnOK
  End Function
  Private Function FncMaker_Check(ByVal intCD As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True
    If intCD = 0 Then

    Else
      intFind(0) = intCD

      dtw = gdtbMaker.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If
    Return blnOK

  End Function
  Private Function FncClass_Check(ByVal intCD As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True
    If intCD = 0 Then

    Else
      intFind(0) = intCD
      dtw = gdtbClass.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If
    Return blnOK

  End Function

  Private Function FncSiire_Check(ByVal intCD As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True
    If intCD = 0 Then

    Else
      intFind(0) = intCD
      dtw = gdtbSiire.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If
    Return blnOK

  End Function

  ''' <summary>
  ''' A blank part number passes; otherwise the pair of maker and trimmed part number must exist.
  ''' </summary>
  Private Function FncHinban_Check(ByVal intMaker As Integer, ByVal strHinban As String) As Boolean
    Dim blnOK As Boolean
    Dim intFind(1) As Object
    Dim dtw As DataRow

    blnOK = True
    If strHinban.Trim = "" Then

    Else

      intFind(0) = intMaker
      intFind(1) = strHinban.Trim
      dtw = gdtbHinban.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If
    Return blnOK

  End Function
  Private Function FncTanto_Check(ByVal lngCD As Long) As Boolean
    Dim blnOK As Boolean
    Dim intFind(0) As Object
    Dim dtw As DataRow

    blnOK = True

    If lngCD = 0 Then

    Else

      intFind(0) = lngCD

      dtw = gdtbTanto.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If

    Return blnOK
  End Function
  ''' <summary>
  ''' A sub key of 0 passes; otherwise the pair of main key and sub key is looked up.
  ''' </summary>
  Private Function FncSName_Check(ByVal intMain As Integer, ByVal intSub As Integer) As Boolean
    Dim blnOK As Boolean
    Dim intFind(1) As Object
    Dim dtw As DataRow

    blnOK = True

    If intSub = 0 Then

    Else

      intFind(0) = intMain
      intFind(1) = intSub
      dtw = gdtbSname.Rows.Find(intFind)
      If dtw Is Nothing Then
        blnOK = False
      End If
    End If
    Return blnOK

  End Function
  ''' <summary>
  ''' Customer codes are checked through gobjKmf instead of a loaded table; 0 passes.
  ''' </summary>
  Private Function FncKMF_Check(ByVal lngCD As Long) As Boolean
    Dim blnOK As Boolean

    blnOK = True
    If lngCD = 0 Then
    Else
      With gobjKmf
        .mintKaisya = gintIni会社
        .mlngCd = lngCD
        If .fncKmf_Check() Then

        Else
          blnOK = False
        End If
      End With
    End If

    Return blnOK
  End Function

  ''' <summary>
  ''' Accepts 0 as no date. Any other value is formatted as an eight-digit yyyy/mm/dd string and
  ''' must be a real date, so a month part of 13 or a day part of 32 fails.
  ''' </summary>
  Private Function FncDate_Check(ByVal intdate As Integer) As Boolean
    Dim blnOK As Boolean
    Dim strDate As String

    blnOK = True
    If intdate = 0 Then
    Else

      strDate = Format(intdate, "0000/00/00")
      If IsDate(strDate) Then

      Else
        blnOK = False
      End If

    End If
    Return blnOK
  End Function
#End Region

  ''' <summary>
  ''' Selects the whole text when the box is clicked.
  ''' </summary>
  Private Sub subTextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    CType(sender, TextBox).SelectAll()
  End Sub

  ''' <summary>
  ''' Asks for the PDF file name through the same write dialog used for CSV, starting in the PDF
  ''' folder, and returns the dialog status. F7 opens the print form only on status 0, and each
  ''' status leaves its own stored message on the panel.
  ''' </summary>
  Private Function subPDFFile_Out() As Integer

    gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"

    gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH

    gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
    gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
    gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

    gobjCommDB.pfcCSV_Write_Main()

    Dim strFile As String = gobjCommDB.mstrCSV_Write_File_Name
    Dim intSTATUS As Integer = gobjCommDB.mintCSV_Write_Status

    If intSTATUS = 0 Then
      With gobjCommDB
        If .FncGET_MSG(29, 29) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)


    ElseIf intSTATUS = 1 Then
      With gobjCommDB
        If .FncGET_MSG(22, 22) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    ElseIf intSTATUS = 2 Then
      With gobjCommDB
        If .FncGET_MSG(23, 23) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    Else
      With gobjCommDB
        If .FncGET_MSG(20, 20) Then
          CntFP.mcntFPstrMsg = .mstrMsg_1
        End If
      End With
      CntFP.cntsubFP_Disp(5)
    End If

    Return intSTATUS
  End Function

  ''' <summary>
  ''' Copies the check-box choices into the globals that FncWrite_Item_main reads, then runs the
  ''' write.
  ''' </summary>
  Private Sub sub実行処理()
    gblnInsert = chkNEW.Checked
    gblnUpdate = chkUPDATE.Checked

    Call sub実行処理_Main()


  End Sub

  ''' <summary>
  ''' Writes every error-free record in order, from 1 to the count in lblRead_Co, and stops at the
  ''' first failed write. gintWrite_Co counts the records attempted and gintTouroku_Co the records
  ''' passed to an insert or update; the labels repaint every 100. On success the totals are shown
  ''' and the screen is reset. On failure the screen and counts stay as they are.
  ''' </summary>
  Private Sub sub実行処理_Main()
    Dim lngLine_Co As Integer
    Dim i As Integer
    Dim blnOK As Boolean

    ' This label holds the data-line count from F11, which equals the number of records a
    ' successful F10 parsed, so the loop stays inside gudtKMF.
    lngLine_Co = CInt(lblRead_Co.Text)

    blnOK = True
    gintWrite_Co = 0
    gintTouroku_Co = 0

    CntFP.mcntFPintPbar(0) = lngLine_Co
    CntFP.mcntFPintPbar(1) = 0
    CntFP.cntsubFP_Disp(6)

    For i = 1 To lngLine_Co
      If gudtKMF(i).mintERR = 0 Then
        gintWrite_Co = gintWrite_Co + 1
        blnOK = FncWrite_Item_main(i)
        If blnOK = False Then
          Exit For
        End If
      End If
      If gintWrite_Co Mod 100 = 0 Then

        lblWrite_Co.Text = Format(gintWrite_Co, "#,##0")
        lblWrite_Co.Refresh()
      End If

      If gintTouroku_Co Mod 100 = 0 Then
        lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")
        lblTouroku_Co.Refresh()
      End If

      CntFP.mcntFPintPbar(1) = i
      CntFP.cntsubFP_Disp(6)

    Next i
    If blnOK Then

      lblWrite_Co.Text = Format(gintWrite_Co, "#,##0")
      lblTouroku_Co.Text = Format(gintTouroku_Co, "#,##0")

      MsgBox("実行処理を終了しました。")
      Call sub画面初期化()

    Else
      MsgBox("実行中にエラーが発生しました。")
    End If

  End Sub

  ''' <summary>
  ''' Chooses between insert and update for one record by looking up its card code, not its customer
  ''' code, with fncKmf_Check2. An existing card is updated when updates are allowed, and a new one
  ''' is inserted when inserts are allowed. A record whose operation is not allowed is skipped and
  ''' returns True. gintTouroku_Co rises after the call whatever its result.
  ''' </summary>
  Private Function FncWrite_Item_main(ByVal intLine As Integer) As Boolean
    Dim blnOK As Boolean

    blnOK = True
    With gobjKmf
      .mintKaisya = gintIni会社
      .mlngCd = gudtKMF(intLine).mlngCCD

      If .fncKmf_Check2 Then
        If gblnUpdate Then
          blnOK = FncSyohn_UpDate(intLine)
          gintTouroku_Co = gintTouroku_Co + 1
        End If
      Else
        If gblnInsert Then

          blnOK = FncSyohn_Insert(intLine)
          gintTouroku_Co = gintTouroku_Co + 1
        End If
      End If
    End With

    Return blnOK
  End Function

  ''' <summary>
  ''' Copies the record into gobjKmf and runs fnc顧客_新規. It then starts a transaction on mcnnMate,
  ''' stores it in mtrnOracle and runs Fnc送信顧客ファイル処理 with 3 and then with 1. The commit happens only
  ''' when both steps succeed; any failure returns False, which ends the F12 loop.
  ''' </summary>
  Private Function FncSyohn_Insert(ByVal intLine As Integer) As Boolean
    Dim blnOK As Boolean
    blnOK = True

    Call SubudtKMF_To_gobjKMF(intLine)
    With gobjKmf

      If .fnc顧客_新規 Then

        .mtrnOracle = mcnnMate.BeginTransaction

        If .Fnc送信顧客ファイル処理(3) Then
          '**IN1 顧客ファイル更新処理
          If .Fnc送信顧客ファイル処理(1) Then
            .mtrnOracle.Commit()
          Else
            blnOK = False
          End If

        Else
          blnOK = False
        End If

      Else
        blnOK = False
      End If
    End With
    Return blnOK
  End Function

  ''' <summary>
  ''' Follows the same sequence as the insert, with fnc顧客_変更 as the first step.
  ''' </summary>
  Private Function FncSyohn_UpDate(ByVal intLine As Integer) As Boolean
    Dim blnOK As Boolean
    blnOK = True

    Call SubudtKMF_To_gobjKMF(intLine)

    With gobjKmf

      If .fnc顧客_変更 Then

        .mtrnOracle = mcnnMate.BeginTransaction

        If .Fnc送信顧客ファイル処理(3) Then

          If .Fnc送信顧客ファイル処理(1) Then
            '**IN1 顧客ファイル更新処理
            .mtrnOracle.Commit()
          Else
            blnOK = False
          End If

        Else
          blnOK = False
        End If
      Else
        blnOK = False
      End If
    End With

    Return blnOK
  End Function

  ''' <summary>
  ''' Clears gobjKmf and copies record intLine into its slot 0. The company comes from the settings
  ''' rather than the file, and the terminal number and program id are stamped on each record.
  ''' </summary>
  Private Sub SubudtKMF_To_gobjKMF(ByVal intLine As Integer)

    With gobjKmf

      .sub顧客_Clear_All()

      '---------------------------------------------------------------------------------------------------
      .mudtKMF(0).mintKAISYA = gintIni会社
      .mudtKMF(0).mlngCD = gudtKMF(intLine).mlngCD
      .mudtKMF(0).mlngCCD = gudtKMF(intLine).mlngCCD
      .mudtKMF(0).mstrNM = gudtKMF(intLine).mstrNM
      .mudtKMF(0).mstrKANA = gudtKMF(intLine).mstrKANA
      .mudtKMF(0).mstrTEL = gudtKMF(intLine).mstrTEL
      .mudtKMF(0).mstrKEITAI = gudtKMF(intLine).mstrKEITAI
      .mudtKMF(0).mstrFAX = gudtKMF(intLine).mstrFAX
      .mudtKMF(0).mstrMAIL = gudtKMF(intLine).mstrMAIL
      .mudtKMF(0).mstrMAIL1 = gudtKMF(intLine).mstrMAIL1
      .mudtKMF(0).mstrZIPCD = gudtKMF(intLine).mstrZIPCD
      .mudtKMF(0).mstrADDR1 = gudtKMF(intLine).mstrADDR1
      .mudtKMF(0).mstrADDR2 = gudtKMF(intLine).mstrADDR2
      .mudtKMF(0).mstrADDR3 = gudtKMF(intLine).mstrADDR3
      .mudtKMF(0).mlngOYACD = gudtKMF(intLine).mlngOYACD
      .mudtKMF(0).mintTENPO = gudtKMF(intLine).mintTENPO
      ' The staff code is held as Long in the parsed record and assigned to an Integer member
      ' here.
      .mudtKMF(0).mintTANTO = gudtKMF(intLine).mlngTANTO
      .mudtKMF(0).mlngSYOKAISYA = gudtKMF(intLine).mlngSYOKAISYA
      .mudtKMF(0).mintNYUKAI = gudtKMF(intLine).mintNYUKAI
      .mudtKMF(0).mintSEX = gudtKMF(intLine).mintSEX
      .mudtKMF(0).mintMARR = gudtKMF(intLine).mintMARR
      .mudtKMF(0).mintTYMD = gudtKMF(intLine).mintTYMD
      .mudtKMF(0).mintSYKGYO = gudtKMF(intLine).mintSYKGYO
      .mudtKMF(0).mintCHIKU = gudtKMF(intLine).mintCHIKU
      .mudtKMF(0).mintRANK = gudtKMF(intLine).mintRANK
      .mudtKMF(0).mintSKUBN1 = gudtKMF(intLine).mintSKUBN1
      .mudtKMF(0).mintSKUBN2 = gudtKMF(intLine).mintSKUBN2
      .mudtKMF(0).mintSKUBN3 = gudtKMF(intLine).mintSKUBN3
      .mudtKMF(0).mintSKUBN4 = gudtKMF(intLine).mintSKUBN4
      .mudtKMF(0).mintSKUBN5 = gudtKMF(intLine).mintSKUBN5
      .mudtKMF(0).mintSKUBN6 = gudtKMF(intLine).mintSKUBN6
      .mudtKMF(0).mintMEIFLG = gudtKMF(intLine).mintMEIFLG
      .mudtKMF(0).mintDMFLG = gudtKMF(intLine).mintDMFLG
      .mudtKMF(0).mintMAILFLG = gudtKMF(intLine).mintMAILFLG
      .mudtKMF(0).mintBKKUBN = gudtKMF(intLine).mintBKKUBN
      .mudtKMF(0).mintKAKFLG = gudtKMF(intLine).mintKAKFLG
      .mudtKMF(0).mlngUOYACD = gudtKMF(intLine).mlngUOYACD
      .mudtKMF(0).mdecGENDO = gudtKMF(intLine).mdecGENDO
      .mudtKMF(0).mintSIME1 = gudtKMF(intLine).mintSIME1
      .mudtKMF(0).mintSITE1 = gudtKMF(intLine).mintSITE1
      .mudtKMF(0).mintSIME2 = gudtKMF(intLine).mintSIME2
      .mudtKMF(0).mintSITE2 = gudtKMF(intLine).mintSITE2
      .mudtKMF(0).mintSIME3 = gudtKMF(intLine).mintSIME3
      .mudtKMF(0).mintSITE3 = gudtKMF(intLine).mintSITE3
      .mudtKMF(0).mintSIME4 = gudtKMF(intLine).mintSIME4
      .mudtKMF(0).mintSITE4 = gudtKMF(intLine).mintSITE4
      .mudtKMF(0).mintKYAKUKUBN = gudtKMF(intLine).mintKYAKUKUBN
      .mudtKMF(0).mintUDATE = gudtKMF(intLine).mintUDATE
      .mudtKMF(0).mintPDATE = gudtKMF(intLine).mintPDATE
      .mudtKMF(0).mintPOINT = gudtKMF(intLine).mintPOINT
      .mudtKMF(0).mstrMEMO = gudtKMF(intLine).mstrMEMO
      .mudtKMF(0).mintPTIME = gudtKMF(intLine).mintPTIME
      .mudtKMF(0).mintDELDATE = gudtKMF(intLine).mintDELDATE
      .mudtKMF(0).mintPRANK = gudtKMF(intLine).mintPRANK

      .mudtKMF(0).mintYukoDate = gudtKMF(intLine).mintYukoDate

      .mudtKMF(0).mintTNMTNO = gintIni端末
      .mudtKMF(0).mstrPGMID = gstrPGMID

    End With

  End Sub

  ''' <summary>
  ''' Returns the screen to its start state: the title and the type and header captions from the
  ''' layout, an empty file name and counts, the start key state, an empty message and an empty
  ''' progress bar. It must run after the layout has been converted, because it reads those globals.
  ''' </summary>
  Private Sub sub画面初期化()

    lblTitle.Text = gstrMT1080Title.Trim

    If gint1LineFlag = 1 Then
      If gstr種別 = "" Then
        lbl種別.Text = "種別の行があります。"
      Else
        lbl種別.Text = "種別の行があります。種別は : " & gstr種別 & " です。 "
      End If
    Else
      lbl種別.Text = "種別の行はありません。"
    End If

    If gint2LineFlag = 1 Then
      lblヘッド.Text = "ヘッドの行があります。"
    Else
      lblヘッド.Text = "ヘッドの行はありません。"
    End If

    ' Emptying lblRead_Co also leaves F12 without a line count until a new search and read.
    txtCSV_File.Text = ""
    lblRead_Co.Text = ""
    lblOK_Co.Text = ""
    lblNG_Co.Text = ""
    lblWrite_Co.Text = ""
    lblTouroku_Co.Text = ""

    ' This is the start state: exit, cancel, search (F11), the layout keys and the staff and
    ' settings keys are on, and read, execute and the error outputs are off.
    Fkey(1) = True
    Fkey(3) = True
    Fkey(5) = False
    Fkey(6) = False
    Fkey(7) = False
    Fkey(8) = False
    Fkey(9) = True
    Fkey(10) = False
    Fkey(11) = True
    Fkey(12) = False
    Fkey(13) = True
    Fkey(17) = True
    Fkey(21) = True


    Call subFkey_Function()

    CntFP.mcntFPstrMsg = ""
    CntFP.cntsubFP_Disp(5)
    CntFP.mcntFPintPbar(0) = 0
    CntFP.mcntFPintPbar(1) = 0
    CntFP.cntsubFP_Disp(6)

  End Sub

End Class
