''' <summary>
''' MT1080 顧客CSV取込: the start of the program and the objects, settings and work areas that the
''' screen, its report and its forms share.
''' </summary>
Public Module ModMT1080_Main

  '** 共通オブジェクト ******************************************************
  Public gobjCommDB As New clsCommDB
  Public gobjTenpo As New clsMaster("SELECT cd FROM tenpo WHERE kaisya = @p1")
  Public gobjBumon As New clsMaster("SELECT cd FROM bumon WHERE kaisya = @p1")
  Public gobjTanto As New clsTanto
  Public gobjSystm As New clsSystm
  Public gobjSname As New clsMaster("SELECT main, sub FROM sname WHERE kaisya = @p1")
  Public gobjKmf As New clsKmf
  ''' <summary>
  ''' One form serves every password prompt; its VisibleChanged handler clears the previous entry
  ''' and mintPassWord each time it is shown.
  ''' </summary>
  Public gobjPassWord As New FrmPassWord
  Public gFrm店舗選択 As New Frm店舗選択
  Public gobjJan As Object
  Public gcntFP As cntFkeyPanel.cntFkeyPanel
  ''' <summary>
  ''' This is a separate object from the connection that clsCommDB.pfcDBOpen creates and opens into
  ''' its own mcnnMate field.
  ''' </summary>
  Public mcnnMate As New NpgsqlConnection

  '** 初期設定の写し ******************************************************
  Public gintIni会社 As Integer
  Public gintIni店舗 As Integer
  Public gstrIni名称 As String
  Public gintIni端末 As Integer
  Public gstrIni端末名称 As String
  Public glngIni担当者 As Long
  Public gintInt複数起動 As Integer
  Public gstrIniオラクル As String
  ''' <summary>
  ''' The settings form reads and writes the CSV folders, the two Last flags, the PDF folder, the
  ''' printer and TotalPage both here and in gobjCommDB.Xml初期設定, so the two copies agree after F12.
  ''' </summary>
  Public gstrIniCSV_READ_PATH As String
  Public gstrIniCSV_READ_PATHLast As String
  ''' <summary>
  ''' 1 means the dialog starts from the last folder used; the settings form checks its box only for
  ''' 1.
  ''' </summary>
  Public gintIniCSV_READ_Last As Integer
  Public gstrIniCSV_WRITE_PATH As String
  Public gstrIniCSV_WRITE_PATHLast As String
  Public gintIniCSV_WRITE_Last As Integer
  Public gstrIniEXCEL_PATH As String
  Public gstrIniPDF_PATH As String
  Public gstrIniLOG_PATH As String
  Public gstrIniLOG As String
  Public gintIni端末Level As Integer
  Public gintIni担当Level As Integer
  Public gintIniメンテMode As Integer
  Public gblnIni実行chk As Boolean
  Public gintIniSuperPassWord As Integer
  Public gintIniPrintNo As Integer
  Public gintIni検索 As Integer
  Public gintIni処理店舗 As Integer
  Public gstrIniプリンター As String
  Public gintIni週開始曜日 As Integer
  Public gintIni下代表示 As Integer
  ''' <summary>
  ''' 1 when the settings form's report box is checked, otherwise 0.
  ''' </summary>
  Public gintIniTotalPage As Integer

  '** 画面の状態 ******************************************************
  Public gstrVER As String
  Public gstrAPL_PATH As String
  Public gintSTART_Date As Integer
  Public gintSTART_Time As Integer
  Public gstrName As String = "MT1080"
  Public gstrPGMID As String = "MT1080"
  Public gHeaderTitle As String
  Public gstrMT1080Title As String
  Public gstr種別 As String
  Public gint1LineFlag As Integer
  Public gint2LineFlag As Integer
  Public gintMax_colam As Integer
  Public gstrPrinterNm As String
  Public gstrCSV_File_Name As String
  Public gstrCSV_File_Co As Integer
  Public gintOK_Co As Integer
  Public gintNG_Co As Integer
  Public gintWrite_Co As Integer
  Public gintTouroku_Co As Integer
  Public gblnInsert As Boolean
  Public gblnUpdate As Boolean
  Public gintPrintType As Integer

  '** Ｆキーの色 ******************************************************
  Public gcolBフリー As Color = Color.LightGray
  Public gcolFフリー As Color = Color.Black
  ''' <summary>
  ''' B is a key's background and F its text colour, in pairs. The key panel falls back to system
  ''' colours only for Color.Empty, which none of these is.
  ''' </summary>
  Public gcolB新規 As Color = Color.LightSkyBlue
  Public gcolF新規 As Color = Color.Navy
  Public gcolB変更 As Color = Color.PaleGreen
  Public gcolF変更 As Color = Color.DarkGreen
  Public gcolB削除 As Color = Color.LightPink
  Public gcolF削除 As Color = Color.Red
  Public gcolB印字 As Color = Color.LightYellow
  Public gcolF印字 As Color = Color.Black

  '** マスタの写し（画面表示時に読込） ******************************************************
  Public gdtbTenpo As New DataTable
  ''' <summary>
  ''' Fill adds the company's rows to whatever each table already holds, so filling a table twice
  ''' without clearing it can repeat rows.
  ''' </summary>
  Public gdtbBumon As New DataTable
  Public gdtbTanto As New DataTable
  Public gdtbSname As New DataTable
  Public gdtbMaker As New DataTable
  Public gdtbClass As New DataTable
  Public gdtbSiire As New DataTable
  Public gdtbHinban As New DataTable

  '** 取込データ（添字 1 から。0 は使わない） ******************************************************
  Public Structure KMF_Data
    ''' <summary>
    ''' This is not the same type as clsKmf.KMF_Data. Here the staff code mlngTANTO is Long and
    ''' there are mintERR and mstrErr, while clsKmf's version has an Integer mintTANTO plus
    ''' mintTNMTNO and mstrPGMID, so rows must be copied field by field.
    ''' </summary>
    Public mintKAISYA As Integer
    Public mlngCD As Long
    Public mlngCCD As Long
    Public mstrNM As String
    Public mstrKANA As String
    Public mstrTEL As String
    Public mstrKEITAI As String
    Public mstrFAX As String
    Public mstrMAIL As String
    Public mstrMAIL1 As String
    Public mstrZIPCD As String
    Public mstrADDR1 As String
    Public mstrADDR2 As String
    Public mstrADDR3 As String
    Public mlngOYACD As Long
    Public mintTENPO As Integer
    Public mlngTANTO As Long
    Public mlngSYOKAISYA As Long
    Public mintNYUKAI As Integer
    Public mintSEX As Integer
    Public mintMARR As Integer
    Public mintTYMD As Integer
    Public mintSYKGYO As Integer
    Public mintCHIKU As Integer
    Public mintRANK As Integer
    Public mintSKUBN1 As Integer
    Public mintSKUBN2 As Integer
    Public mintSKUBN3 As Integer
    Public mintSKUBN4 As Integer
    Public mintSKUBN5 As Integer
    Public mintSKUBN6 As Integer
    Public mintMEIFLG As Integer
    Public mintDMFLG As Integer
    Public mintMAILFLG As Integer
    Public mintBKKUBN As Integer
    Public mintKAKFLG As Integer
    Public mlngUOYACD As Long
    Public mdecGENDO As Decimal
    Public mintSIME1 As Integer
    Public mintSITE1 As Integer
    Public mintSIME2 As Integer
    Public mintSITE2 As Integer
    Public mintSIME3 As Integer
    Public mintSITE3 As Integer
    Public mintSIME4 As Integer
    Public mintSITE4 As Integer
    Public mintKYAKUKUBN As Integer
    Public mintUDATE As Integer
    Public mintPDATE As Integer
    Public mintPOINT As Integer
    Public mstrMEMO As String
    Public mintPTIME As Integer
    Public mintDELDATE As Integer
    Public mintPRANK As Integer
    Public mintYukoDate As Integer
    Public mintERR As Integer
    Public mstrErr As String
  End Structure
  ''' <summary>
  ''' The array is Nothing until it is ReDim'd. Row 0 stays unused, so n rows need an upper bound of
  ''' n.
  ''' </summary>
  Public gudtKMF() As KMF_Data

  '** 画面定義（sub各項目定義変換処理 が埋める） ******************************************************
  Public Structure 項目Data
    ''' <summary>
    ''' The fields run in the same order as the layout form's grid columns: name, flag, column,
    ''' check, numeric, zero and byte follow strDummy.
    ''' </summary>
    Public strDummy As String
    Public strName As String
    Public intFlag As Integer
    Public intColam As Integer
    Public intCheck As Integer
    Public intNumeric As Integer
    Public intZero As Integer
    Public intByte As Integer
  End Structure
  ''' <summary>
  ''' An upper bound of 80 gives 81 entries, 0 to 80, the same size as clsKmf.mbln有効.
  ''' </summary>
  Public gudt項目Data(80) As 項目Data

  Public Structure 帳票ヘッダー項目Data
    ''' <summary>
    ''' In a declaration list every name takes the final As String, so all thirty header names are
    ''' strings.
    ''' </summary>
    Public mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
    Public mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
    Public mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
    Public mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
    Public mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
    Public mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
  End Structure
  ''' <summary>
  ''' An upper bound of 1 gives two entries, 0 and 1.
  ''' </summary>
  Public gudt帳票ヘッダー項目Data(1) As 帳票ヘッダー項目Data

  Public Sub Main()
    Application.EnableVisualStyles()
    ' Run returns when the main form closes, and that ends the program.
    Application.Run(New mFrmMT1080)
  End Sub

End Module
