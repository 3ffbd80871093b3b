Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' The customer master (kmf) and its send table (kmf_send): the existence checks by customer and by
''' card code, the insert, the update of the items that the layout turns on, and the send rows.
''' </summary>
Public Class clsKmf

  ''' <summary>One customer; each field is the column named by the field without its type prefix.</summary>
  Public Structure KMF_Data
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
    Public mintTANTO As Integer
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
    Public mintTNMTNO As Integer
    Public mstrPGMID As String
  End Structure

  Public mcnnMate As NpgsqlConnection
  Public mobjcommDB As clsCommDB
  Public mintKaisya As Integer
  Public mlngCd As Long
  Public mbln有効(80) As Boolean
  Public mudtKMF(0) As KMF_Data
  Public mtrnOracle As NpgsqlTransaction

  ' The column of each layout index (2 to 56) as the screen fills it; 55 is not used.
  Private Shared ReadOnly mstrColumn() As String = {"", "", "cd", "ccd", "nm", "kana", "tel", "keitai", "fax",
    "mail", "mail1", "zipcd", "addr1", "addr2", "addr3", "oyacd", "tenpo", "tanto", "syokaisya", "nyukai", "sex",
    "marr", "tymd", "sykgyo", "chiku", "rank", "skubn1", "skubn2", "skubn3", "skubn4", "skubn5", "skubn6",
    "meiflg", "dmflg", "mailflg", "bkkubn", "kakflg", "uoyacd", "gendo", "sime1", "site1", "sime2", "site2",
    "sime3", "site3", "sime4", "site4", "kyakukubn", "udate", "pdate", "point", "memo", "ptime", "deldate",
    "prank", "", "yukodate"}
  ' Written on every insert and update: the terminal and the program.
  Private Shared ReadOnly mstrStamp() As String = {"tnmtno", "pgmid"}
  ' The field of each column: the field's name without its type prefix.
  Private Shared ReadOnly mfldColumn As Dictionary(Of String, FieldInfo) = GetType(KMF_Data).GetFields().ToDictionary(
    Function(f) Regex.Replace(f.Name, "^m(str|int|lng|dec)", "").ToLower)

  ''' <summary>True when the company has the customer code mlngCd.</summary>
  Public Function fncKmf_Check() As Boolean
    Return clsCommDB.pfcCommand(mcnnMate, "SELECT count(*) FROM kmf WHERE kaisya = @p1 AND cd = @p2", mintKaisya, mlngCd).ExecuteScalar() > 0
  End Function

  ''' <summary>True when the company has the card code mlngCd.</summary>
  Public Function fncKmf_Check2() As Boolean
    Return clsCommDB.pfcCommand(mcnnMate, "SELECT count(*) FROM kmf WHERE kaisya = @p1 AND ccd = @p2", mintKaisya, mlngCd).ExecuteScalar() > 0
  End Function

  Public Sub sub顧客_Clear_All()
    ReDim mudtKMF(0)
  End Sub

  ''' <summary>Inserts mudtKMF(0) with every field.</summary>
  Public Function fnc顧客_新規() As Boolean
    Dim strCols() As String = mstrColumn.Where(Function(s) s <> "").Concat(mstrStamp).ToArray()
    Return FncKmf_Execute("INSERT INTO kmf (kaisya, " & Join(strCols, ", ") & ") VALUES (@kaisya, @" & Join(strCols, ", @") & ")", strCols)
  End Function

  ''' <summary>
  ''' Updates the customer of mudtKMF(0)'s company and card code in the items whose mbln有効 flag is
  ''' on; the others keep what the master holds.
  ''' </summary>
  Public Function fnc顧客_変更() As Boolean
    Dim strCols() As String = Enumerable.Range(0, mstrColumn.Length).Where(Function(i) mbln有効(i) AndAlso mstrColumn(i) <> "").Select(Function(i) mstrColumn(i)).Concat(mstrStamp).ToArray()
    Return FncKmf_Execute("UPDATE kmf SET " & String.Join(", ", strCols.Select(Function(s) s & " = @" & s)) & " WHERE kaisya = @kaisya AND ccd = @key", strCols)
  End Function

  Private Function FncKmf_Execute(ByVal strSQL As String, ByVal strCols() As String) As Boolean
    Dim cmd As New NpgsqlCommand(strSQL, mcnnMate)
    cmd.Parameters.AddWithValue("kaisya", mudtKMF(0).mintKAISYA)
    cmd.Parameters.AddWithValue("key", mudtKMF(0).mlngCCD)
    For Each strCol As String In strCols
      Dim objValue As Object = mfldColumn(strCol).GetValue(mudtKMF(0))
      cmd.Parameters.AddWithValue(strCol, If(objValue, DBNull.Value))
    Next
    Try
      Return cmd.ExecuteNonQuery() = 1
    Catch ex As NpgsqlException
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The send table of mudtKMF(0)'s customer, inside mtrnOracle: mode 3 deletes its rows, mode 1
  ''' adds its row as the customer master now holds it.
  ''' </summary>
  Public Function Fnc送信顧客ファイル処理(ByVal intMode As Integer) As Boolean
    Dim strSQL As String = If(intMode = 3, "DELETE FROM kmf_send WHERE kaisya = @p1 AND cd = @p2",
                              "INSERT INTO kmf_send SELECT * FROM kmf WHERE kaisya = @p1 AND cd = @p2")
    Dim cmd As NpgsqlCommand = clsCommDB.pfcCommand(mcnnMate, strSQL, mudtKMF(0).mintKAISYA, mudtKMF(0).mlngCD)
    cmd.Transaction = mtrnOracle
    Try
      Dim intRows As Integer = cmd.ExecuteNonQuery()
      Return intMode = 3 OrElse intRows = 1
    Catch ex As NpgsqlException
      Return False
    End Try
  End Function

End Class
