' STAND-IN for the commercial report library DataDynamics.ActiveReports (see ActiveReport.vb): the
' document that Run makes, its viewer, its printer and its PDF export.
Imports System.IO
Imports System.Text

Public Class Page
  Public ReadOnly Lines As New List(Of String)
End Class

''' <summary>
''' The printer is a device and is not driven here: Print writes the pages as text to printed.txt in
''' the folder of the running program, after a line naming the printer.
''' </summary>
Public Class Printer
  Public PrinterName As String = ""
End Class

Public Class Document
  Public ReadOnly Pages As New List(Of Page)
  Public ReadOnly Printer As New Printer

  Public Function Text() As String
    Return String.Join(vbCrLf & vbFormFeed & vbCrLf, Pages.Select(Function(p) String.Join(vbCrLf, p.Lines)))
  End Function

  Public Sub Print(ByVal blnShowPrintDialog As Boolean, ByVal blnShowPrintProgressDialog As Boolean)
    File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "printed.txt"),
                      "printer: " & Printer.PrinterName & vbCrLf & Text() & vbCrLf)
  End Sub
End Class

Namespace Viewer
  ''' <summary>Shows the document's pages as text.</summary>
  Public Class Viewer
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
      Multiline = True
      [ReadOnly] = True
      ScrollBars = System.Windows.Forms.ScrollBars.Both
      WordWrap = False
      Font = New Font(FontFamily.GenericMonospace, 10.0!)
    End Sub

    Public WriteOnly Property Document As Document
      Set(ByVal value As Document)
        Text = value.Text()
      End Set
    End Property
  End Class
End Namespace

Namespace Export.Pdf
  ''' <summary>
  ''' Writes the document as a PDF: one PDF page per page, each line as text in the Japanese font
  ''' HeiseiKakuGo-W5 (not embedded; the reader substitutes it) with the UniJIS-UCS2-H encoding.
  ''' </summary>
  Public Class PdfExport
    Public Sub Export(ByVal doc As Document, ByVal strFile As String)
      Dim lstObj As New List(Of String)
      Dim strKids As New StringBuilder
      lstObj.Add("<< /Type /Catalog /Pages 2 0 R >>")
      lstObj.Add("")
      lstObj.Add("<< /Type /Font /Subtype /Type0 /BaseFont /HeiseiKakuGo-W5 /Encoding /UniJIS-UCS2-H /DescendantFonts [4 0 R] >>")
      lstObj.Add("<< /Type /Font /Subtype /CIDFontType0 /BaseFont /HeiseiKakuGo-W5 /CIDSystemInfo << /Registry (Adobe) /Ordering (Japan1) /Supplement 2 >> /FontDescriptor 5 0 R >>")
      lstObj.Add("<< /Type /FontDescriptor /FontName /HeiseiKakuGo-W5 /Flags 4 /FontBBox [0 -120 1000 880] /ItalicAngle 0 /Ascent 880 /Descent -120 /CapHeight 700 /StemV 80 >>")
      For Each pg As Page In doc.Pages
        Dim strContent As New StringBuilder("BT /F1 9 Tf 12 TL 30 810 Td" & vbLf)
        For Each strLine As String In pg.Lines
          strContent.Append("<" & BitConverter.ToString(Encoding.BigEndianUnicode.GetBytes(strLine)).Replace("-", "") & "> Tj T*" & vbLf)
        Next
        strContent.Append("ET")
        lstObj.Add("<< /Length " & strContent.Length & " >>" & vbLf & "stream" & vbLf & strContent.ToString & vbLf & "endstream")
        lstObj.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & lstObj.Count & " 0 R >>")
        strKids.Append(lstObj.Count & " 0 R ")
      Next
      lstObj(1) = "<< /Type /Pages /Kids [" & strKids.ToString & "] /Count " & doc.Pages.Count & " >>"

      ' Every byte is ASCII, so a string's length is its length in bytes for the cross-reference table.
      Dim strPdf As New StringBuilder("%PDF-1.4" & vbLf)
      Dim strXref As New StringBuilder("xref" & vbLf & "0 " & (lstObj.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
      For i As Integer = 0 To lstObj.Count - 1
        strXref.Append(strPdf.Length.ToString("0000000000") & " 00000 n " & vbLf)
        strPdf.Append((i + 1) & " 0 obj" & vbLf & lstObj(i) & vbLf & "endobj" & vbLf)
      Next
      Dim intXref As Integer = strPdf.Length
      strPdf.Append(strXref.ToString & "trailer << /Size " & (lstObj.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & intXref & vbLf & "%%EOF" & vbLf)
      File.WriteAllText(strFile, strPdf.ToString, Encoding.ASCII)
    End Sub
  End Class
End Namespace
