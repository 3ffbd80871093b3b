Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The common class of the screens: the settings file INI\初期設定.xml, the database connection, the
''' server date, the message table and the CSV and PDF file dialogs and writer.
''' </summary>
Public Class clsCommDB

  ''' <summary>
  ''' The settings file, one string per setting; the screen converts them to its globals at Load.
  ''' </summary>
  Structure XmlData
    Public Xml会社 As String
    Public Xml店舗 As String
    Public Xml名称 As String
    Public Xml端末 As String
    Public Xml端末名称 As String
    Public Xml担当者 As String
    Public Xml複数起動 As String
    Public Xmlオラクル As String
    Public XmlCSV_READ_PATH As String
    Public XmlCSV_READ_PATHLast As String
    Public XmlCSV_READ_Last As String
    Public XmlCSV_WRITE_PATH As String
    Public XmlCSV_WRITE_PATHLast As String
    Public XmlCSV_WRITE_Last As String
    Public XmlEXCEL_PATH As String
    Public XmlPDF_PATH As String
    Public XmlLOG_PATH As String
    Public XmlLOG As String
    Public Xml端末Level As String
    Public Xml担当Level As String
    Public XmlメンテMode As String
    Public Xml実行チェック As String
    Public XmlSuperPassWord As String
    Public XmlPrintNo As String
    Public Xml検索 As String
    Public Xml処理店舗 As String
    Public Xmlプリンター As String
    Public Xml週開始曜日 As String
    Public Xml下代表示 As String
    Public XmlTotalPage As String
  End Structure
  Public Xml初期設定 As New XmlData
  Public mstr初期設定_File As String = "\INI\初期設定.xml"
  Private serializer As New XmlSerializer(GetType(XmlData))
  Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

  Public mstrPATH As String
  Public mcnnMate As NpgsqlConnection
  Public mintSYSDATE As Integer
  Public mintSYSDATE_Time As Integer
  Public mstrMsg_1 As String
  Public gintSYS_TYPE As Integer
  Public mintPrintSEQ_999 As Integer

  Public mstrCSV_Read_Title As String
  Public mstrCSV_Read_Path As String
  Public mstrCSV_Read_File_Name As String
  Public mstrCSV_Raed_Name As String
  Public mintCSV_Read_Status As Integer

  Public mstrCSV_Write_Title As String
  Public mstrCSV_Write_Path As String
  Public mstrCSV_Write_Name As String
  Public mstrCSV_Write_Filter As String
  Public mstrCSV_Write_Filter_Chk As String
  Public mstrCSV_Write_File_Name As String
  Public mintCSV_Write_Status As Integer

  ''' <summary>Reads the settings file; False when it is missing or cannot be read.</summary>
  Public Function pfc共通開始(ByVal frm As Form) As Boolean
    Try
      Using sr As New StreamReader(mstrPATH & mstr初期設定_File)
        Xml初期設定 = CType(serializer.Deserialize(sr), XmlData)
      End Using
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>Writes the settings back to the settings file.</summary>
  Public Sub psb共通終了()
    Using sw As New StreamWriter(mstrPATH & mstr初期設定_File, False)
      serializer.Serialize(sw, Xml初期設定)
    End Using
  End Sub

  ''' <summary>Opens mcnnMate with the connection string of the setting Xmlオラクル.</summary>
  Public Function pfcDBOpen() As Boolean
    Try
      mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
      mcnnMate.Open()
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>A command on the connection with its values as the parameters @p1, @p2 and so on.</summary>
  Public Shared Function pfcCommand(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal ParamArray objValue() As Object) As NpgsqlCommand
    Dim cmd As New NpgsqlCommand(strSQL, cnn)
    For i As Integer = 0 To objValue.Length - 1
      cmd.Parameters.AddWithValue("p" & (i + 1), objValue(i))
    Next
    Return cmd
  End Function

  ''' <summary>The server's date (yyyymmdd) and time (hhmmss).</summary>
  Public Sub pfcGetSysdate()
    Using rdr As NpgsqlDataReader = pfcCommand(mcnnMate, "SELECT to_char(now(), 'YYYYMMDD')::int, to_char(now(), 'HH24MISS')::int").ExecuteReader()
      rdr.Read()
      mintSYSDATE = rdr.GetInt32(0)
      mintSYSDATE_Time = rdr.GetInt32(1)
    End Using
  End Sub

  ''' <summary>The first message numbered from intFrom to intTo into mstrMsg_1; False when there is none.</summary>
  Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
    Dim objMsg As Object = pfcCommand(mcnnMate, "SELECT msg FROM msg WHERE no BETWEEN @p1 AND @p2 ORDER BY no", intFrom, intTo).ExecuteScalar()
    If objMsg Is Nothing Then
      Return False
    End If
    mstrMsg_1 = objMsg
    Return True
  End Function

  ''' <summary>
  ''' The open-file dialog of the CSV read. Status 0 a file was chosen (mstrCSV_Read_File_Name), 1
  ''' cancelled, 2 the file is missing.
  ''' </summary>
  Public Sub pfcCSV_READ_Main()
    Using dlg As New OpenFileDialog With {.CheckFileExists = False}
      If Not FncFileDialog(dlg, mstrCSV_Read_Title, mstrCSV_Read_Path, mstrCSV_Raed_Name, "CSVファイル(*.csv)|*.CSV|すべてのファイル(*.*)|*.*") Then
        mintCSV_Read_Status = 1
      ElseIf File.Exists(dlg.FileName) Then
        mstrCSV_Read_File_Name = dlg.FileName
        mintCSV_Read_Status = 0
      Else
        mintCSV_Read_Status = 2
      End If
    End Using
  End Sub

  ''' <summary>
  ''' The save-file dialog of the CSV and PDF outputs. Status 0 a file was chosen
  ''' (mstrCSV_Write_File_Name, its folder in mstrCSV_Write_Path), 1 cancelled, 2 the name does not
  ''' end in mstrCSV_Write_Filter_Chk.
  ''' </summary>
  Public Sub pfcCSV_Write_Main()
    Using dlg As New SaveFileDialog With {.AddExtension = False}
      If Not FncFileDialog(dlg, mstrCSV_Write_Title, mstrCSV_Write_Path, mstrCSV_Write_Name, mstrCSV_Write_Filter) Then
        mintCSV_Write_Status = 1
      ElseIf dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
        mstrCSV_Write_File_Name = dlg.FileName
        mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
        mintCSV_Write_Status = 0
      Else
        mintCSV_Write_Status = 2
      End If
    End Using
  End Sub

  ' Shows the file dialog in the folder, proposing the name; False when it was cancelled.
  Private Shared Function FncFileDialog(ByVal dlg As FileDialog, ByVal strTitle As String, ByVal strPath As String,
                                        ByVal strName As String, ByVal strFilter As String) As Boolean
    dlg.Title = strTitle
    dlg.InitialDirectory = strPath
    dlg.FileName = strName
    dlg.Filter = strFilter
    Return dlg.ShowDialog() = DialogResult.OK
  End Function

  ''' <summary>
  ''' Writes one line in Shift_JIS to mstrCSV_Write_File_Name, a new file when blnAppend is False.
  ''' </summary>
  Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strLine As String) As Boolean
    Try
      Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
        sw.Write(If(strLine.EndsWith(vbCrLf), strLine, strLine & vbCrLf))
      End Using
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

End Class
