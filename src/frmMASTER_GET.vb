Namespace frmMASTER_GET

  ''' <summary>
  ''' The master picker: lists the codes and names of master mintInMaster (14 the staff) of company
  ''' mintInKaisya. Enter or a double click picks the selected row (mblnOutFlag, mlngOutCD); Esc or
  ''' closing cancels.
  ''' </summary>
  Public Class mfrmMASTER_GET
    Inherits Form

    ''' <summary>
    ''' mobjCmn and mcnnMate are set by the caller before the form is shown, and the load query runs
    ''' on mcnnMate.
    ''' </summary>
    Public mobjCmn As clsCommDB
    Public mcnnMate As NpgsqlConnection
    Public mblnInCond1_Flag As Boolean
    Public mstrInCond1_Name As String
    Public mlngInCond1_From As Long
    Public mlngInCond1_To As Long
    Public mblnInCond2_Flag As Boolean
    Public mstrInCond2_Name As String
    Public mlngInCond2_From As Long
    Public mlngInCond2_To As Long
    ''' <summary>
    ''' Selects the load query; only 14 has one, so any other value leaves the list empty and the
    ''' title unchanged.
    ''' </summary>
    Public mintInMaster As Integer
    ''' <summary>
    ''' Passed as the query's one value, so the list holds only this company's rows.
    ''' </summary>
    Public mintInKaisya As Integer
    ''' <summary>
    ''' Read by the caller once the form has closed; mlngOutCD means something only when this is
    ''' True.
    ''' </summary>
    Public mblnOutFlag As Boolean
    Public mlngOutCD As Long

    Private mlvwList As New ListView

    Public Sub New()
      Text = "マスタ検索"
      StartPosition = FormStartPosition.CenterScreen
      ' Lets the form's KeyDown see Enter and Esc even while the list has the focus.
      KeyPreview = True
      ClientSize = New Size(420, 440)
      mlvwList.Dock = DockStyle.Fill
      mlvwList.View = View.Details
      mlvwList.FullRowSelect = True
      mlvwList.MultiSelect = False
      mlvwList.Font = New Font("MS UI Gothic", 12.0!)
      mlvwList.Columns.Add("コード", 100)
      mlvwList.Columns.Add("名称", 290)
      Controls.Add(mlvwList)
      AddHandler mlvwList.DoubleClick, Sub() subSelect()
    End Sub

    Private Sub mfrmMASTER_GET_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      Dim strSQL As String = ""
      ' Reset on each load, so closing or Esc reports no pick.
      mblnOutFlag = False
      Select Case mintInMaster
        Case 14
          Text = "担当者検索"
          strSQL = "SELECT cd, name FROM tanto WHERE kaisya = @p1 ORDER BY cd"
      End Select
      If strSQL = "" Then
        Exit Sub
      End If
      ' With no query the form returns above, so this runs only for master 14.
      Using rdr As NpgsqlDataReader = clsCommDB.pfcCommand(mcnnMate, strSQL, mintInKaisya).ExecuteReader()
        Do While rdr.Read()
          ' The code is taken through GetValue and ToString, so any numeric column type fills it;
          ' the name must be text for GetString.
          mlvwList.Items.Add(rdr.GetValue(0).ToString).SubItems.Add(rdr.GetString(1))
        Loop
      End Using
      ' Selecting the first row lets Enter pick at once without a click.
      If mlvwList.Items.Count > 0 Then
        mlvwList.Items(0).Selected = True
      End If
    End Sub

    Private Sub mfrmMASTER_GET_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
      If e.KeyCode = Keys.Enter Then
        subSelect()
      ElseIf e.KeyCode = Keys.Escape Then
        Close()
      End If
    End Sub

    Private Sub subSelect()
      ' On an empty list Enter and double click do nothing, and the flag stays False.
      If mlvwList.SelectedItems.Count = 0 Then
        Exit Sub
      End If
      ' The code text came from the query's first column, so CLng reads it back as the number.
      mlngOutCD = CLng(mlvwList.SelectedItems(0).Text)
      mblnOutFlag = True
      Close()
    End Sub

  End Class

End Namespace
