' STAND-IN for the commercial report library DataDynamics.ActiveReports, which is not to be had
' here: only the members that MT1080 calls, written from its callers. A report's layout is a plain
' XML file of this stand-in's own (sections holding labels, text boxes and lines); Run fetches the
' data, fills each control from the field its DataField names and keeps the text of every visible
' section as the lines of the document's pages.
Imports System.Xml.Linq

Public Enum SummaryRunning
  None
  Group
  All
End Enum

Public Class ActiveReport

  Public Class FetchEventArgs
    Inherits EventArgs
    Public EOF As Boolean
  End Class
  Public Delegate Sub FetchEventHandler(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

  Public Event DataInitialize As EventHandler
  Public Event FetchData As FetchEventHandler

  Public ReadOnly Sections As New Dictionary(Of String, Section)
  Public ReadOnly Fields As New FieldCollection
  Public Document As New Document
  ' Detail lines on one page.
  Public LinesPerPage As Integer = 50

  ''' <summary>Builds the sections and controls from the layout embedded in the assembly of typReport.</summary>
  Public Sub LoadLayout(ByVal typReport As Type, ByVal strResource As String)
    Dim xdoc As XDocument = XDocument.Load(typReport.Assembly.GetManifestResourceStream(strResource))
    For Each xsec As XElement In xdoc.Root.Elements("Section")
      Dim sec As Section = Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xsec.@Type))
      For Each xctl As XElement In xsec.Elements()
        Dim ctl As ARControl = Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xctl.Name.LocalName))
        ctl.Name = xctl.@Name
        ctl.DataField = xctl.@DataField
        ctl.Text = If(xctl.@Text, ctl.Text)
        ctl.Left = Val(xctl.@Left)
        ctl.Top = Val(xctl.@Top)
        sec.Controls.Add(ctl)
      Next
      Sections.Add(xsec.@Name, sec)
    Next
  End Sub

  ''' <summary>Runs the report into Document: DataInitialize, then FetchData until EOF.</summary>
  Public Sub Run()
    Dim lstDetail As New List(Of String)
    Document = New Document
    RaiseEvent DataInitialize(Me, EventArgs.Empty)
    Do
      Dim eArgs As New FetchEventArgs
      RaiseEvent FetchData(Me, eArgs)
      If eArgs.EOF Then
        Exit Do
      End If
      For Each sec As Detail In Sections.Values.OfType(Of Detail)()
        lstDetail.AddRange(FncSection_Lines(sec, 0, 0))
      Next
    Loop
    Dim intPages As Integer = Math.Max(1, CInt(Math.Ceiling(lstDetail.Count / LinesPerPage)))
    For intPage As Integer = 1 To intPages
      Dim pg As New Page
      Dim blnLast As Boolean = intPage = intPages
      For Each sec As Section In Sections.Values
        If TypeOf sec Is Detail Then
          pg.Lines.AddRange(lstDetail.Skip((intPage - 1) * LinesPerPage).Take(LinesPerPage))
        ElseIf TypeOf sec Is PageHeader OrElse TypeOf sec Is GroupHeader OrElse TypeOf sec Is PageFooter OrElse
               (TypeOf sec Is ReportHeader AndAlso intPage = 1) OrElse (TypeOf sec Is GroupFooter AndAlso blnLast) OrElse
               (TypeOf sec Is ReportFooter AndAlso blnLast) Then
          pg.Lines.AddRange(FncSection_Lines(sec, intPage, intPages))
        End If
      Next
      Document.Pages.Add(pg)
    Next
  End Sub

  ' Fills the section's controls from the fields (PageNumber and PageCount from the page), raises
  ' Format and returns the section's lines: one per Top, the texts ordered by Left.
  Private Function FncSection_Lines(ByVal sec As Section, ByVal intPage As Integer, ByVal intPages As Integer) As List(Of String)
    For Each ctl As ARControl In sec.Controls.Where(Function(c) c.DataField <> "")
      Select Case ctl.DataField
        Case "PageNumber"
          ctl.Text = intPage.ToString
        Case "PageCount"
          ctl.Text = intPages.ToString
        Case Else
          ctl.Text = If(Fields.ContainsKey(ctl.DataField), Convert.ToString(Fields(ctl.DataField).Value), "")
      End Select
    Next
    sec.subFormat()
    If Not sec.Visible Then
      Return New List(Of String)
    End If
    Return sec.Controls.Where(Function(c) c.Visible AndAlso c.Text <> "").GroupBy(Function(c) c.Top).OrderBy(Function(g) g.Key).
      Select(Function(g) String.Join("  ", g.OrderBy(Function(c) c.Left).Select(Function(c) c.Text))).ToList()
  End Function

End Class

Public Class Field
  Public Value As Object
End Class

Public Class FieldCollection
  Inherits Dictionary(Of String, Field)

  Public Overloads Sub Add(ByVal strName As String)
    Me(strName) = New Field
  End Sub
End Class

Public MustInherit Class Section
  Public ReadOnly Controls As New List(Of ARControl)
  Public ReadOnly Bookmarks As New List(Of String)
  Public Visible As Boolean = True
  Public BackColor As Color
  Public Event Format As EventHandler

  Public Sub AddBookmark(ByVal strText As String)
    Bookmarks.Add(strText)
  End Sub

  Friend Sub subFormat()
    RaiseEvent Format(Me, EventArgs.Empty)
  End Sub
End Class

Public Class ReportHeader
  Inherits Section
End Class
Public Class PageHeader
  Inherits Section
End Class
Public Class GroupHeader
  Inherits Section
End Class
Public Class Detail
  Inherits Section
End Class
Public Class GroupFooter
  Inherits Section
End Class
Public Class PageFooter
  Inherits Section
End Class
Public Class ReportFooter
  Inherits Section
End Class

Public MustInherit Class ARControl
  Public Name As String
  Public DataField As String
  Public Text As String = ""
  Public Left As Single
  Public Top As Single
  Public Visible As Boolean = True
End Class

Public Class Label
  Inherits ARControl
End Class

Public Class TextBox
  Inherits ARControl
  Public SummaryRunning As SummaryRunning
End Class

Public Class Line
  Inherits ARControl
  Public Sub New()
    Text = New String("-"c, 100)
  End Sub
End Class
