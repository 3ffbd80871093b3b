Imports System.Reflection

''' <summary>
''' Starts the screen as Sub Main does, against the test database mt1080_test, presses its keys and
''' answers its modal dialogs from a timer, so that no test waits for a person.
''' </summary>
Public Module Harness
  Public ReadOnly Dir As String = Application.StartupPath
  Public ReadOnly LayoutFile As String = Path.Combine(Dir, "INI", "MT1080_顧客CSV取込.xml")
  Public ReadOnly SettingsFile As String = Path.Combine(Dir, "INI", "初期設定.xml")
  Public Const Connection As String = "Host=localhost;Database=mt1080_test;Username=mt1080;Password=mt1080"
  ' Company 1 has stores 1 and 2, staff 1 (no password) and 2 (password 1234), free item 1 of
  ' main code 91 and customer 100 with card 9100, once sent; company 2 has store 9.
  Public Const Fixture As String = "TRUNCATE tenpo, bumon, tanto, sname, kmf, kmf_send;" &
    "INSERT INTO tenpo VALUES (1, 1, '本店'), (1, 2, '支店'), (2, 9, '他社');" &
    "INSERT INTO tanto VALUES (1, 1, '山田太郎', 0, 1), (1, 2, '佐藤花子', 1234, 2);" &
    "INSERT INTO sname VALUES (1, 91, 1, '自由');" &
    "INSERT INTO kmf (kaisya, cd, ccd, nm, kana) VALUES (1, 100, 9100, '既存顧客', 'キゾン');" &
    "INSERT INTO kmf_send SELECT * FROM kmf;"

  ''' <summary>The texts of the message boxes that the timer closed.</summary>
  Public ReadOnly Messages As New List(Of String)
  Private ReadOnly Answers As New Queue(Of Func(Of Form, Boolean))
  Private ReadOnly Seen As New HashSet(Of Form)
  Private WithEvents Ticker As Timer

  Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
    Using cnn As New NpgsqlConnection(Connection)
      cnn.Open()
      Return clsCommDB.pfcCommand(cnn, sql, values).ExecuteScalar()
    End Using
  End Function

  ''' <summary>Fresh shared objects, the shipped settings on the test database, no layout file; then the screen shown.</summary>
  Public Function StartScreen(Optional ByVal staff As Integer = 1) As mFrmMT1080
    gobjCommDB = New clsCommDB
    gobjTenpo = New clsMaster("SELECT cd FROM tenpo WHERE kaisya = @p1")
    gobjBumon = New clsMaster("SELECT cd FROM bumon WHERE kaisya = @p1")
    gobjTanto = New clsTanto
    gobjSystm = New clsSystm
    gobjSname = New clsMaster("SELECT main, sub FROM sname WHERE kaisya = @p1")
    gobjKmf = New clsKmf
    gobjPassWord = New FrmPassWord
    gFrm店舗選択 = New Frm店舗選択
    gdtbTenpo = New Data.DataTable
    gdtbBumon = New Data.DataTable
    gdtbTanto = New Data.DataTable
    gdtbSname = New Data.DataTable
    mcnnMate = New NpgsqlConnection
    File.WriteAllText(SettingsFile, File.ReadAllText(Path.Combine(Dir, "初期設定.shipped.xml")).
      Replace("Database=mt1080;", "Database=mt1080_test;").Replace("<Xml担当者>1<", "<Xml担当者>" & staff & "<"))
    File.Delete(LayoutFile)
    Scalar(Fixture)
    Messages.Clear()
    Dim frm As New mFrmMT1080
    frm.Show()
    Application.DoEvents()
    Return frm
  End Function

  ''' <summary>
  ''' Queues the answers to the next dialogs, in order; an answer that returns False is tried again on
  ''' the next tick. Message boxes are recorded in Messages and closed without taking an answer.
  ''' </summary>
  Public Sub Answer(ByVal ParamArray answer() As Func(Of Form, Boolean))
    If Ticker Is Nothing Then
      Ticker = New Timer With {.Interval = 50}
    End If
    For Each a In answer
      Answers.Enqueue(a)
    Next
    Ticker.Start()
  End Sub

  Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
    Seen.RemoveWhere(Function(f) Not f.Visible)
    Dim frm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Seen.Contains(f))
    If frm Is Nothing Then
      Exit Sub
    ElseIf frm.GetType().Name = "MessageBoxForm" Then
      Seen.Add(frm)
      Messages.Add(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
      frm.Close()
    ElseIf Answers.Count > 0 AndAlso Answers.Peek()(frm) Then
      Seen.Add(frm)
      Answers.Dequeue()
    End If
  End Sub

  ''' <summary>Types a file name into a file dialog and accepts it.</summary>
  Public Function FileName(ByVal name As String) As Func(Of Form, Boolean)
    Return Function(f)
             f.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = name
             f.AcceptButton.PerformClick()
             Return True
           End Function
  End Function

  Public ReadOnly Cancel As Func(Of Form, Boolean) = Function(f)
                                                      f.Close()
                                                      Return True
                                                    End Function

  ''' <summary>A key pressed on the form: KeyDown and, for Shift, KeyUp after it.</summary>
  Public Sub Press(ByVal frm As Form, ByVal key As Keys)
    Dim onKey = Sub(name As String, k As Keys) GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(k)})
    If (key And Keys.Shift) <> 0 Then
      onKey("OnKeyDown", Keys.ShiftKey Or Keys.Shift)
    End If
    onKey("OnKeyDown", key)
    If (key And Keys.Shift) <> 0 Then
      onKey("OnKeyUp", Keys.ShiftKey)
    End If
  End Sub

  ''' <summary>A private member of the screen or a form: a method called, or a field read.</summary>
  Public Function Call_(ByVal obj As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
    Dim flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Dim m As MethodInfo = obj.GetType().GetMethod(name, flags)
    If m IsNot Nothing Then
      Return m.Invoke(obj, args)
    End If
    Return If(obj.GetType().GetField(name, flags), obj.GetType().GetField("_" & name, flags)).GetValue(obj)
  End Function

  ''' <summary>A control of the screen by name, such as "lblOK_Co" or "CntFP".</summary>
  Public Function Ctl(Of T)(ByVal frm As Form, ByVal name As String) As T
    Return CType(CObj(frm.Controls.Find(name, True)(0)), T)
  End Function
End Module
