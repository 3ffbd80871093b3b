''' <summary>
''' Prints an error list from the records in gudtKMF, one detail row per record whose mintERR is
''' non-zero. InitializeReport binds the section and control fields from the embedded layout.
''' DataInitialize then registers the data fields, fills the column and page headers and sets the
''' progress bar maximum. FetchData walks gudtKMF with the cursor mintI, hiding records without
''' errors and filling the fields for the others. Detail_Format bookmarks each visible row and
''' shades every other one, counting with i.
''' </summary>
Public Class RptMT1080_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Index into gudtKMF of the next record to fetch. It starts at 0 and is only ever advanced, in
    ''' FetchData, so one instance walks the array once.
    ''' </summary>
    Private mintI As Integer = 0                        '表示開始エラー№
    Private i As Integer = 1                        'カウント
    Private mintGyo As Integer                          'PrintLine用定数
    ''' <summary>
    ''' Read when the instance is constructed, so gudtKMF must already be filled (and non-null)
    ''' before the report is created; records added later are not printed.
    ''' </summary>
    Private mintDataMax As Integer = gudtKMF.Length     'Sort後MasterData用カウンタ
    Private mintMaxPage As Integer                      'マスタ用出力最大ページNo
    Private mintPage As Integer                         'マスタ用ページカウンタ
    Private mbln1LinePrint As Boolean

    Private mintSeq As Integer
    Private mintTenpo As Integer
    Private mintInitFlag As Integer
    Private Row_M As DataRow

    ''' <summary>
    ''' Sections are cleared first, and InitializeReport then replaces them with the instances found
    ''' in the loaded layout.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.ReportHeader = Nothing
        Me.PageHeader = Nothing
        Me.GrpHead = Nothing
        Me.Detail = Nothing
        Me.GroupFooter1 = Nothing
        Me.PageFooter = Nothing
        Me.ReportFooter = Nothing
        Call Me.InitializeReport()
    End Sub
    Private WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents GrpHead As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Private WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lblH01 As DataDynamics.ActiveReports.Label
    Private lblH04 As DataDynamics.ActiveReports.Label
    Private lblH05 As DataDynamics.ActiveReports.Label
    Private lblH06 As DataDynamics.ActiveReports.Label
    Private lblLine As DataDynamics.ActiveReports.Label
    Private lblCD As DataDynamics.ActiveReports.Label
    Private lblNM As DataDynamics.ActiveReports.Label
    Private lblERR As DataDynamics.ActiveReports.Label

    ''' <summary>
    ''' Controls are taken by position within their section, so the control order in the layout
    ''' resource must match these indexes; reordering controls in the layout gives wrong casts or
    ''' wrong labels.
    ''' </summary>
    Public Sub InitializeReport()
        Me.LoadLayout(Me.GetType(), "MT1080.RptMT1080_Out.rpx")
        Me.ReportHeader = CType(Me.Sections("ReportHeader"), DataDynamics.ActiveReports.ReportHeader)
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHead = CType(Me.Sections("GrpHead"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GroupFooter1 = CType(Me.Sections("GroupFooter1"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        Me.ReportFooter = CType(Me.Sections("ReportFooter"), DataDynamics.ActiveReports.ReportFooter)
        Me.lblDATE = CType(Me.GrpHead.Controls(0), DataDynamics.ActiveReports.Label)
        Me.Label1 = CType(Me.GrpHead.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.GrpHead.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.GrpHead.Controls(3), DataDynamics.ActiveReports.Label)
        Me.txtPGMID = CType(Me.GrpHead.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtVer = CType(Me.GrpHead.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.GrpHead.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.txtPage = CType(Me.GrpHead.Controls(7), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.GrpHead.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.GrpHead.Controls(9), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.GrpHead.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Line1 = CType(Me.GrpHead.Controls(11), DataDynamics.ActiveReports.Line)
        Me.LineHead = CType(Me.GrpHead.Controls(12), DataDynamics.ActiveReports.Line)
        Me.lblH01 = CType(Me.GrpHead.Controls(13), DataDynamics.ActiveReports.Label)
        Me.lblH04 = CType(Me.GrpHead.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lblH05 = CType(Me.GrpHead.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lblH06 = CType(Me.GrpHead.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lblLine = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblCD = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblNM = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblERR = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)

    End Sub

    ''' <summary>
    ''' Runs once before the first FetchData, so all fixed header values and counters are set here.
    ''' </summary>
    Private Sub RptMt0713_Out_DataInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        ' With a single initial page the per-page number and its label are hidden, Label6 is moved
        ' left, and the total-page box runs its summary over the whole report.
        If gintIniTotalPage = 1 Then            '初期ページ数１のとき
            Label6.Left = 9.66
            txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If

        '-------- Fields Add--------
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("HDATE")
        Me.Fields.Add("TITLE") '追加
        Me.Fields.Add("LINE") '追加
        Me.Fields.Add("CD") '追加
        Me.Fields.Add("NAME") '追加
        Me.Fields.Add("ERR") '追加
        '-------- 変数初期化--------
        i = 0
        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True '１行印字可能フラグTrue（データが無いときフッターに書くため)

        '-------- Subページヘッダーセット--------
        Call SubHead_set()

        '-------- Fieldsセット--------
        Fields("TITLE").Value = gHeaderTitle & "エラーリスト"
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' The format always prints at least one digit with no padding, so 7 gives "7" and 0 gives
        ' "0".
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")

        Fields("HDATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        '-------- プログレスバーカウントセット --------
        gcntFP.mcntFPintPbar(0) = mintDataMax

    End Sub

    ''' <summary>
    ''' With mintDataMax = 3 the calls fetch indexes 0, 1 and 2, and the fourth call sets EOF. An
    ''' empty array ends on the first call.
    ''' </summary>
    Private Sub RptMt0713_Out2_FetchData(ByVal sender As System.Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        '-------- Sort後データ出力範囲外制御 --------
        If mintI > (mintDataMax - 1) Then
            eArgs.EOF = True : Exit Sub
        End If

        Dim inti As Integer = mintI

        ' Or evaluates both sides, so gudtKMF(0) is still read; this is within range because the
        ' EOF check above passed. Index 0 is never shown, and neither is any record whose mintERR
        ' is 0. The fields are left as they were for these hidden rows.
        If mintI = 0 Or gudtKMF(inti).mintERR = 0 Then
            Detail.Visible = False
        Else
            Detail.Visible = True
            ' The line number is the array index itself, so the record at index 4 prints "4",
            ' however many rows were hidden before it.
            Fields("LINE").Value = Format((mintI), "#0")
            Fields("CD").Value = Format((gudtKMF(inti).mlngCD), "#0")
            Fields("NAME").Value = gudtKMF(inti).mstrNM

            Fields("ERR").Value = gudtKMF(inti).mstrErr
        End If
        ' Advanced for hidden records too, so every record is visited exactly once and the
        ' progress count reaches mintDataMax.
        mintI = mintI + 1

        '-------- プログレスバーカウント --------
        gcntFP.mcntFPintPbar(1) = mintI
        ' Called after the count is stored so the display reflects the current record.
        gcntFP.cntsubFP_Disp(6)

        '-------- ループ制御用設定 ---------
        eArgs.EOF = False

    End Sub
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' Hidden rows (no error) take no bookmark and no turn in the shading.
        If Detail.Visible = False Then
            Exit Sub
        End If

        '内容帳票＿ヘッダー文字列集計表に反映
        Detail.AddBookmark("(顧客 : " + lblCD.Text + ")" + lblNM.Text)

        '-------- 1行おきに色付け --------
        Dim mColor As Color
        ' i is reset to 0 in DataInitialize, so the first row shown is shaded Gainsboro. Odd
        ' rows get the default Color value.
        If i Mod 2 = 0 Then
            Detail.BackColor = Color.Gainsboro
        Else
            Detail.BackColor = mColor
        End If
        ' Counted only for visible rows, so the shading alternates among printed rows regardless
        ' of how many records were hidden between them.
        i += 1

    End Sub
    ''' <summary>
    ''' All four column headings come from element 0 of gudt帳票ヘッダー項目Data, so that array must have at
    ''' least one entry before DataInitialize runs.
    ''' </summary>
    Private Sub SubHead_set()
        '-------- ページヘッダーセット-------

        Dim index As Integer
        index = 0
        lblH01.Text = gudt帳票ヘッダー項目Data(index).mstrHeaderNm1
        lblH04.Text = gudt帳票ヘッダー項目Data(index).mstrHeaderNm2
        lblH05.Text = gudt帳票ヘッダー項目Data(index).mstrHeaderNm3
        lblH06.Text = gudt帳票ヘッダー項目Data(index).mstrHeaderNm4

    End Sub
End Class
