Namespace cntFkeyPanel

  ''' <summary>
  ''' The function-key panel: a message line, a progress bar and twelve keys. Page 1 shows keys 1 to
  ''' 12 (F1 to F12), page 2, while Shift is held, keys 13 to 24 labelled F1 to F12 again.
  ''' </summary>
  Public Class cntFkeyPanel
    Inherits UserControl

    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    Public mcntFPintPbar(1) As Integer

    Public Event cntFkey_Down(ByVal e As Integer)
    Public Event cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer)

    Private mlblMsg As New Label
    Private mpbrBar As New ProgressBar
    Private mbtnKey(11) As Button
    Private mintPage As Integer = 1

    Public Sub New()
      mlblMsg.SetBounds(4, 2, 1004, 22)
      mlblMsg.Font = New Font("MS UI Gothic", 12.0!, FontStyle.Bold)
      mlblMsg.ForeColor = Color.Blue
      mpbrBar.SetBounds(4, 26, 1004, 12)
      Controls.Add(mlblMsg)
      Controls.Add(mpbrBar)
      For i As Integer = 0 To 11
        Dim intKey As Integer = i + 1
        mbtnKey(i) = New Button
        mbtnKey(i).SetBounds(4 + i * 84, 42, 80, 54)
        mbtnKey(i).Font = New Font("MS UI Gothic", 10.0!, FontStyle.Bold)
        AddHandler mbtnKey(i).Click, Sub() cntFkey_Down_Chk(intKey)
        AddHandler mbtnKey(i).MouseEnter, Sub() RaiseEvent cntFkey_Mouse(True, intKey)
        AddHandler mbtnKey(i).MouseLeave, Sub() RaiseEvent cntFkey_Mouse(False, intKey)
        Controls.Add(mbtnKey(i))
      Next
    End Sub

    ''' <summary>Turns every key off and clears the labels, the message and the progress bar.</summary>
    Public Sub mcntFP_Init()
      ReDim mcntFPintF_FUNC(24), mcntFPstrL_NAME(24), mcntFPstrB_NAME(24), mcntFPcolBColor(24), mcntFPcolFColor(24)
      ReDim mcntFPintPbar(1)
      mcntFPstrMsg = ""
      cntsubFP_Disp(1)
      cntsubFP_Disp(5)
      cntsubFP_Disp(6)
    End Sub

    ''' <summary>1 and 2 show that page of keys, 5 the message, 6 the progress bar.</summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
      Select Case intMode
        Case 1, 2
          mintPage = intMode
          For i As Integer = 0 To 11
            Dim intKey As Integer = (intMode - 1) * 12 + i + 1
            mbtnKey(i).Text = mcntFPstrL_NAME(intKey) & vbCrLf & mcntFPstrB_NAME(intKey)
            mbtnKey(i).BackColor = If(mcntFPcolBColor(intKey).IsEmpty, SystemColors.Control, mcntFPcolBColor(intKey))
            mbtnKey(i).ForeColor = If(mcntFPcolFColor(intKey).IsEmpty, SystemColors.ControlText, mcntFPcolFColor(intKey))
            mbtnKey(i).Enabled = mcntFPintF_FUNC(intKey)
          Next
        Case 5
          mlblMsg.Text = mcntFPstrMsg
        Case 6
          mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
          mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
      End Select
      Refresh()
    End Sub

    ''' <summary>Key intKey (1 to 12) of the page shown was pressed: raises cntFkey_Down when it is on.</summary>
    Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
      If intKey <= 12 Then
        intKey += (mintPage - 1) * 12
      End If
      If intKey <= 24 AndAlso mcntFPintF_FUNC(intKey) Then
        RaiseEvent cntFkey_Down(intKey)
      End If
    End Sub

    Public Sub cntsubFP_Focus(ByVal intKey As Integer)
      mbtnKey((intKey - 1) Mod 12).Focus()
    End Sub

  End Class

End Namespace
