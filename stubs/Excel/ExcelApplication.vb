' Stand-in for Microsoft Excel, a host program that is not to be had here (no Excel, no COM).
' CreateObject("Excel.Application") finds this class by its ProgId. It is no spreadsheet engine:
' it keeps the book in memory with just the members that the report code calls, and writes the
' open book out as text (BookText) so that a run can be read. Formulas stay text; nothing is
' calculated.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

<ProgId("Excel.Application")>
Public Class Application

    ''' <summary>The running instance: the report code drops its own reference while the book stays open.</summary>
    Public Shared Running As Application

    Public Property Visible As Boolean
    Public Property SheetsInNewWorkbook As Integer = 1
    Public Property ScreenUpdating As Boolean = True
    Public Property Caption As String = "Microsoft Excel"
    Public Property Version As String = "12.0"
    Public Property Selection As Object
    Public ReadOnly Property Workbooks As New Workbooks(Me)
    Public Property ActiveWorkbook As Workbook

    Public Sub New()
        Running = Me
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Worksheets(Optional ByVal index As Object = Nothing) As Object
        Get
            Return ActiveWorkbook.Worksheets(index)
        End Get
    End Property

    Public Sub Quit()
        Running = Nothing
    End Sub

    ''' <summary>The open book as text: sheets in order, set cells, hidden rows, buttons, charts, VBA modules.</summary>
    Public Function BookText() As String
        Dim sb As New StringBuilder()
        If ActiveWorkbook Is Nothing Then Return ""
        For Each s As Sheet In ActiveWorkbook.AllSheets
            s.Write(sb)
        Next
        For Each m As VBComponent In ActiveWorkbook.VBProject.Components
            sb.Append("[Module]").Append(vbLf).Append(m.CodeModule.Text.Replace(vbCr, vbLf)).Append(vbLf)
        Next
        Return sb.ToString()
    End Function

End Class

Public Class Workbooks
    Private ReadOnly App As Application
    Private ReadOnly Books As New List(Of Workbook)

    Public Sub New(ByVal argApp As Application)
        App = argApp
    End Sub

    Public Function Add() As Workbook
        Dim book As New Workbook(App)
        Books.Add(book)
        App.ActiveWorkbook = book
        For i As Integer = 1 To App.SheetsInNewWorkbook
            book.Worksheets.Add()
        Next
        book.Worksheets(1).Select()
        Return book
    End Function

    Friend Sub Remove(ByVal argBook As Workbook)
        Books.Remove(argBook)
        If App.ActiveWorkbook Is argBook Then App.ActiveWorkbook = Nothing
    End Sub
End Class

Public Class Workbook
    Friend ReadOnly App As Application
    Friend ReadOnly AllSheets As New List(Of Sheet)
    Public Property ActiveSheet As Sheet
    Public ReadOnly Property VBProject As New VBProject()

    Public Sub New(ByVal argApp As Application)
        App = argApp
    End Sub

    Public ReadOnly Property Worksheets(Optional ByVal index As Object = Nothing) As Object
        Get
            Return New Sheets(Me, GetType(Worksheet)).Item(index)
        End Get
    End Property

    Public ReadOnly Property Charts(Optional ByVal index As Object = Nothing) As Object
        Get
            Return New Sheets(Me, GetType(Chart)).Item(index)
        End Get
    End Property

    Public ReadOnly Property Sheets(Optional ByVal index As Object = Nothing) As Object
        Get
            Return New Sheets(Me, GetType(Sheet)).Item(index)
        End Get
    End Property

    Public Sub Close()
        App.Workbooks.Remove(Me)
    End Sub
End Class

''' <summary>Worksheets, Charts or Sheets of a book: Excel counts chart sheets in Sheets.</summary>
Public Class Sheets
    Private ReadOnly Book As Workbook
    Private ReadOnly Kind As Type

    Public Sub New(ByVal argBook As Workbook, ByVal argKind As Type)
        Book = argBook
        Kind = argKind
    End Sub

    Private Function List() As List(Of Sheet)
        Return Book.AllSheets.FindAll(Function(s) Kind.IsInstanceOfType(s))
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return List().Count
        End Get
    End Property

    ''' <summary>The collection itself without an index; a sheet by 1-based number or by name in any case.</summary>
    Default Public ReadOnly Property Item(ByVal index As Object) As Object
        Get
            If index Is Nothing Then Return Me
            If TypeOf index Is String Then
                Return List().Find(Function(s) String.Equals(s.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
            End If
            Return List()(CInt(index) - 1)
        End Get
    End Property

    ''' <summary>Like Excel: the new sheet goes before the active one and becomes active.</summary>
    Public Function Add() As Object
        Dim s As Sheet
        If Kind Is GetType(Chart) Then
            s = New Chart(Book) With {.Name = "Chart" & (Count + 1)}
        Else
            s = New Worksheet(Book) With {.Name = "Sheet" & (Count + 1)}
        End If
        Dim at As Integer = Book.AllSheets.IndexOf(Book.ActiveSheet)
        Book.AllSheets.Insert(If(at < 0, Book.AllSheets.Count, at), s)
        Book.ActiveSheet = s
        Return s
    End Function
End Class

Public MustInherit Class Sheet
    Friend ReadOnly Book As Workbook
    Friend ReadOnly ButtonList As New List(Of Button)
    Public Property Name As String
    Public Property Visible As Boolean = True

    Protected Sub New(ByVal argBook As Workbook)
        Book = argBook
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return Book.App
        End Get
    End Property

    Public ReadOnly Property Buttons As New Buttons(Me)

    Public Sub [Select]()
        Book.ActiveSheet = Me
    End Sub

    Public Sub Move(Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
        Book.AllSheets.Remove(Me)
        If after IsNot Nothing Then
            Book.AllSheets.Insert(Book.AllSheets.IndexOf(DirectCast(after, Sheet)) + 1, Me)
        Else
            Book.AllSheets.Insert(Book.AllSheets.IndexOf(DirectCast(before, Sheet)), Me)
        End If
    End Sub

    Friend Overridable Sub Write(ByVal sb As StringBuilder)
        For Each b As Button In ButtonList
            sb.AppendFormat("  button {0} ""{1}"" OnAction={2}", b.Name, b.Characters.Text, b.OnAction).Append(vbLf)
        Next
    End Sub
End Class

Public Class Worksheet
    Inherits Sheet

    Friend ReadOnly Values As New SortedDictionary(Of Long, Object)
    Friend ReadOnly Formats As New Dictionary(Of Long, String)
    Friend ReadOnly HiddenRows As New SortedSet(Of Integer)

    Public Sub New(ByVal argBook As Workbook)
        MyBase.New(argBook)
    End Sub

    Public Property Cells(ByVal row As Object, ByVal col As Object) As Object
        Get
            Return New Range(Me, New Integer() {CInt(row), CInt(col), CInt(row), CInt(col)})
        End Get
        Set(ByVal value As Object)
            DirectCast(Cells(row, col), Range).Value = value
        End Set
    End Property

    ''' <summary>"A1", "$A$1:$B$2", "A1:B2, D1:D2", or the block between two ranges.</summary>
    Public Property Range(ByVal cell1 As Object, Optional ByVal cell2 As Object = Nothing) As Object
        Get
            If TypeOf cell1 Is Range Then
                Dim a As Integer() = DirectCast(cell1, Range).Areas(0)
                Dim b As Integer() = If(cell2 Is Nothing, a, DirectCast(cell2, Range).Areas(0))
                Return New Range(Me, New Integer() {Math.Min(a(0), b(0)), Math.Min(a(1), b(1)), Math.Max(a(2), b(2)), Math.Max(a(3), b(3))})
            End If
            Dim areas As New List(Of Integer())
            For Each part As String In CStr(cell1).Split(","c)
                Dim ends As String() = part.Trim().Split(":"c)
                Dim p As Integer() = ParseCell(ends(0)), q As Integer() = ParseCell(ends(ends.Length - 1))
                areas.Add(New Integer() {p(0), p(1), q(0), q(1)})
            Next
            Return New Range(Me, areas.ToArray())
        End Get
        Set(ByVal value As Object)
            DirectCast(Range(cell1, cell2), Range).Value = value
        End Set
    End Property

    Private Shared Function ParseCell(ByVal argRef As String) As Integer()
        Dim m As Match = Regex.Match(argRef.ToUpperInvariant(), "^\$?([A-Z]+)\$?([0-9]+)$")
        If Not m.Success Then Throw New ArgumentException(argRef)
        Dim col As Integer = 0
        For Each c As Char In m.Groups(1).Value
            col = col * 26 + (AscW(c) - AscW("A"c) + 1)
        Next
        Return New Integer() {CInt(m.Groups(2).Value), col}
    End Function

    Friend Shared Function Key(ByVal row As Integer, ByVal col As Integer) As Long
        Return CLng(row) * 100000L + col
    End Function

    Friend Overrides Sub Write(ByVal sb As StringBuilder)
        sb.AppendFormat("[Sheet] {0} ({1})", Name, If(Visible, "visible", "hidden")).Append(vbLf)
        For Each kv As KeyValuePair(Of Long, Object) In Values
            Dim r As Integer = CInt(kv.Key \ 100000L), c As Integer = CInt(kv.Key Mod 100000L)
            Dim fmt As String = Nothing
            Formats.TryGetValue(kv.Key, fmt)
            sb.AppendFormat(CultureInfo.InvariantCulture, "  {0} = {1}", Global.Excel.Range.ColumnName(c) & r, kv.Value)
            If fmt IsNot Nothing Then sb.AppendFormat("  [{0}]", fmt)
            sb.Append(vbLf)
        Next
        If HiddenRows.Count > 0 Then sb.Append("  hidden rows: ").Append(String.Join(",", HiddenRows)).Append(vbLf)
        MyBase.Write(sb)
    End Sub
End Class

Public Class Range
    Friend ReadOnly Sheet As Worksheet
    Friend ReadOnly Areas As Integer()()

    Public Sub New(ByVal argSheet As Worksheet, ParamArray argAreas As Integer()())
        Sheet = argSheet
        Areas = argAreas
    End Sub

    Private Iterator Function Keys() As IEnumerable(Of Long)
        For Each a As Integer() In Areas
            For r As Integer = a(0) To a(2)
                For c As Integer = a(1) To a(3)
                    Yield Worksheet.Key(r, c)
                Next
            Next
        Next
    End Function

    Public Property Value As Object
        Get
            Dim v As Object = Nothing
            Sheet.Values.TryGetValue(Worksheet.Key(Areas(0)(0), Areas(0)(1)), v)
            Return v
        End Get
        Set(ByVal v As Object)
            For Each k As Long In Keys()
                If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Length = 0) Then
                    Sheet.Values.Remove(k)
                Else
                    Sheet.Values(k) = v
                End If
            Next
        End Set
    End Property

    Public WriteOnly Property NumberFormat As String
        Set(ByVal f As String)
            For Each k As Long In Keys()
                Sheet.Formats(k) = f
            Next
        End Set
    End Property

    ''' <summary>Height 0 hides the rows.</summary>
    Public WriteOnly Property RowHeight As Double
        Set(ByVal h As Double)
            For Each a As Integer() In Areas
                For r As Integer = a(0) To a(2)
                    If h = 0 Then Sheet.HiddenRows.Add(r) Else Sheet.HiddenRows.Remove(r)
                Next
            Next
        End Set
    End Property

    Public Property HorizontalAlignment As Object
    Public Property ColumnWidth As Object
    Public ReadOnly Property Font As New Font()

    Public ReadOnly Property Borders(ByVal index As Object) As Border
        Get
            Return New Border()
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Dim parts As New List(Of String)
            For Each a As Integer() In Areas
                Dim s As String = String.Format("${0}${1}", ColumnName(a(1)), a(0))
                If a(0) <> a(2) OrElse a(1) <> a(3) Then s &= String.Format(":${0}${1}", ColumnName(a(3)), a(2))
                parts.Add(s)
            Next
            Return String.Join(",", parts)
        End Get
    End Property

    Friend Shared Function ColumnName(ByVal col As Integer) As String
        Dim s As String = ""
        While col > 0
            s = ChrW(AscW("A"c) + (col - 1) Mod 26) & s
            col = (col - 1) \ 26
        End While
        Return s
    End Function

    Public Sub [Select]()
        Sheet.Application.Selection = Me
    End Sub
End Class

Public Class Border
    Public Property Weight As Object
    Public Property ColorIndex As Object
    Public Property LineStyle As Object
End Class

Public Class Font
    Public Property Name As String
    Public Property Size As Object
    Public Property FontStyle As String
    Public Property Underline As Object
    Public Property ColorIndex As Object
End Class

Public Class Buttons
    Private ReadOnly Owner As Sheet

    Public Sub New(ByVal argOwner As Sheet)
        Owner = argOwner
    End Sub

    Public Function Add(ByVal left As Object, ByVal top As Object, ByVal width As Object, ByVal height As Object) As Button
        Dim b As New Button(Owner.Application)
        Owner.ButtonList.Add(b)
        Return b
    End Function
End Class

Public Class Button
    Private ReadOnly App As Application
    Private ReadOnly Chars As New Characters()
    Public Property Name As String
    Public Property Placement As Object
    Public Property PrintObject As Boolean
    Public Property OnAction As String
    Public ReadOnly Property Font As New Font()

    Public Sub New(ByVal argApp As Application)
        App = argApp
    End Sub

    Public ReadOnly Property Characters(Optional ByVal start As Object = Nothing, Optional ByVal length As Object = Nothing) As Characters
        Get
            Return Chars
        End Get
    End Property

    Public Sub [Select]()
        App.Selection = Me
    End Sub
End Class

Public Class Characters
    Public Property Text As String
End Class

''' <summary>A chart sheet, or a chart embedded in one through ChartObjects.</summary>
Public Class Chart
    Inherits Sheet

    Private Gallery As Object
    Private SourceAddress As String
    Private Title As String
    Private ReadOnly Embedded As New List(Of Chart)

    Public Sub New(ByVal argBook As Workbook)
        MyBase.New(argBook)
    End Sub

    Public Sub ChartWizard(Optional ByVal Source As Object = Nothing, Optional ByVal Gallery As Object = Nothing,
                           Optional ByVal Format As Object = Nothing, Optional ByVal PlotBy As Object = Nothing,
                           Optional ByVal CategoryLabels As Object = Nothing, Optional ByVal SeriesLabels As Object = Nothing,
                           Optional ByVal HasLegend As Object = Nothing, Optional ByVal Title As Object = Nothing,
                           Optional ByVal CategoryTitle As Object = Nothing, Optional ByVal ValueTitle As Object = Nothing,
                           Optional ByVal ExtraTitle As Object = Nothing)
        Me.Gallery = Gallery
        Me.SourceAddress = DirectCast(Source, Range).Address
        Me.Title = CStr(Title)
    End Sub

    Public ReadOnly Property ChartObjects As New ChartObjectList(Me)

    Public Class ChartObjectList
        Private ReadOnly Owner As Chart

        Public Sub New(ByVal argOwner As Chart)
            Owner = argOwner
        End Sub

        Public Function Add(ByVal left As Object, ByVal top As Object, ByVal width As Object, ByVal height As Object) As ChartObject
            Dim c As New Chart(Owner.Book)
            Owner.Embedded.Add(c)
            Return New ChartObject With {.Chart = c}
        End Function
    End Class

    Public Class ChartObject
        Public Property Chart As Chart
    End Class

    Friend Overrides Sub Write(ByVal sb As StringBuilder)
        sb.AppendFormat("[Chart] {0} ({1})", Name, If(Visible, "visible", "hidden")).Append(vbLf)
        For Each c As Chart In New Chart() {Me}.Concat(Embedded)
            sb.AppendFormat("  chart type={0} source={1} title={2}", Convert.ToInt32(c.Gallery), c.SourceAddress, If(c.Title, "").Replace(vbLf, "\n")).Append(vbLf)
        Next
        MyBase.Write(sb)
    End Sub
End Class

Public Class VBProject
    Friend ReadOnly Components As New List(Of VBComponent)
    Public ReadOnly Property VBComponents As New VBComponents(Me)
End Class

Public Class VBComponents
    Private ReadOnly Project As VBProject

    Public Sub New(ByVal argProject As VBProject)
        Project = argProject
    End Sub

    Public Function Add(ByVal componentType As Integer) As VBComponent
        Dim c As New VBComponent()
        Project.Components.Add(c)
        Return c
    End Function
End Class

Public Class VBComponent
    Public ReadOnly Property CodeModule As New CodeModule()
End Class

Public Class CodeModule
    Friend Text As String = ""

    Public Sub AddFromString(ByVal code As String)
        Text &= code
    End Sub
End Class
