''' <summary>
''' A master read by company: stores (tenpo), departments (bumon) and the name master (sname). The
''' screen copies each master's codes into its DataTables once, at Shown.
''' </summary>
Public Class clsMaster
  Public mcnnMate As NpgsqlConnection
  Public mobjcommDB As clsCommDB
  Public mintKAISYA As Integer
  Private mstrSQL As String

  ''' <param name="strSQL">The query of the key columns, with the company as @p1.</param>
  Public Sub New(ByVal strSQL As String)
    mstrSQL = strSQL
  End Sub

  ''' <summary>Adds the company's rows to the table, whose key columns the caller has made.</summary>
  Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
    Using adp As New NpgsqlDataAdapter(clsCommDB.pfcCommand(mcnnMate, mstrSQL, mintKAISYA))
      adp.Fill(dtb)
    End Using
    Return True
  End Function
End Class

''' <summary>The staff master (tanto): its codes, and one staff member's name, password and level.</summary>
Public Class clsTanto
  Inherits clsMaster
  Public mlngCD As Long
  Public mstrTANTO_Name As String
  Public mintPassWord As Integer
  Public mintLevel As Integer

  Public Sub New()
    MyBase.New("SELECT cd FROM tanto WHERE kaisya = @p1")
  End Sub

  ''' <summary>True when the company has the staff code mlngCD; fills its name, password and level.</summary>
  Public Function fncTANTO_Check() As Boolean
    Using rdr As NpgsqlDataReader = clsCommDB.pfcCommand(mcnnMate, "SELECT name, password, level FROM tanto WHERE kaisya = @p1 AND cd = @p2", mintKAISYA, mlngCD).ExecuteReader()
      If Not rdr.Read() Then
        Return False
      End If
      mstrTANTO_Name = rdr.GetString(0)
      mintPassWord = rdr.GetInt32(1)
      mintLevel = rdr.GetInt32(2)
    End Using
    Return True
  End Function
End Class

''' <summary>The system master; this screen only hands it the connection.</summary>
Public Class clsSystm
  Public mcnnMate As NpgsqlConnection
  Public mobjcommDB As clsCommDB
End Class

''' <summary>The store picker; this screen only hands it the connection.</summary>
Public Class Frm店舗選択
  Inherits Form
  Public mcnnMate As NpgsqlConnection
  Public gobjcommDB As clsCommDB
End Class
