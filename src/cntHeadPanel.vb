Namespace cntHaedPanel

  ''' <summary>
  ''' The header panel: title, program, version on the first line; store, terminal and staff, each
  ''' with its caption, on the second (mcntHP_NAME 0 to 9).
  ''' </summary>
  Public Class cntHeadPanel
    Inherits UserControl

    Public mcntHP_NAME(9) As String

    Private mlblName(9) As Label
    ' Left, top and width of each name.
    Private Shared ReadOnly mintBounds(,) As Integer = {{4, 8, 560}, {700, 8, 120}, {830, 8, 176}, {300, 44, 84},
      {384, 44, 60}, {450, 44, 84}, {534, 44, 60}, {600, 44, 70}, {670, 44, 70}, {740, 44, 266}}

    Public Sub New()
      For i As Integer = 0 To 9
        mlblName(i) = New Label
        mlblName(i).SetBounds(mintBounds(i, 0), mintBounds(i, 1), mintBounds(i, 2), 28)
        mlblName(i).Font = New Font("MS UI Gothic", If(i = 0, 18.0!, 12.0!), FontStyle.Bold)
        Controls.Add(mlblName(i))
      Next
    End Sub

    Public Sub mcntHP_Init()
      ReDim mcntHP_NAME(9)
      mcntHP_Disp()
    End Sub

    Public Sub mcntHP_Disp()
      For i As Integer = 0 To 9
        mlblName(i).Text = mcntHP_NAME(i)
      Next
    End Sub

  End Class

End Namespace
