''' <summary>The item checks of a read, through the screen as the program builds it (no database).</summary>
Public Class ItemRuleTests
  ''' <summary>
  ''' Built and never shown, so these checks need no database.
  ''' </summary>
  Private ReadOnly frm As New mFrmMT1080

  <Fact>
  Public Sub NumericAndZeroChecksFollowTheItemFlags()
    ' Flag 1 demands digits; with 0 any text passes.
    Assert.True(Call_(frm, "FncNumeric_check", "12", 1))
    Assert.False(Call_(frm, "FncNumeric_check", "1x", 1))
    Assert.True(Call_(frm, "FncNumeric_check", "1x", 0))
    Assert.False(Call_(frm, "FncZero_check", "0", 1, 1))
    Assert.True(Call_(frm, "FncZero_check", "0", 0, 1))
  End Sub

  <Fact>
  Public Sub LengthIsShiftJisBytesForTextAndDigitsForNumbers()
    ' Four full-width characters are 8 Shift_JIS bytes, so a limit of 8 passes and 7 fails; for
    ' numbers the limit counts digits.
    Assert.True(Call_(frm, "FncByte_check", "山田太郎", 8, 0))
    Assert.False(Call_(frm, "FncByte_check", "山田太郎", 7, 0))
    Assert.True(Call_(frm, "FncByte_check", "99999", 5, 1))
    Assert.False(Call_(frm, "FncByte_check", "100000", 5, 1))
  End Sub

  <Fact>
  Public Sub DateCheckTakesRealDatesAndZero()
    Assert.True(Call_(frm, "FncDate_Check", 20140611))
    Assert.False(Call_(frm, "FncDate_Check", 20140231))
    ' Zero passes as an empty date.
    Assert.True(Call_(frm, "FncDate_Check", 0))
  End Sub
End Class
