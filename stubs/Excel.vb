' Stand-in for Microsoft Excel, a host program reached through COM that cannot run here: the types of
' Microsoft.Office.Interop.Excel that Expo names, with only the members it calls. Each workbook lives in
' an NPOI HSSFWorkbook, so that SaveAs writes a real .xls file.
Imports System.Globalization
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util
Imports SS = NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        ' The last Application created, on which [Global] acts as Excel's Global object does.
        Friend Shared Running As Application
        Friend ActiveWorkbook As Workbook

        Public Property SheetsInNewWorkbook As Integer = 1
        Public Property Visible As Boolean
        Public ReadOnly Property LanguageSettings As New Global.Microsoft.Office.Core.LanguageSettings
        Public ReadOnly Property Workbooks As New Workbooks(Me)

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public Function CentimetersToPoints(ByVal Centimeters As Double) As Double
            Return Centimeters / 2.54 * 72
        End Function

        Public Sub Quit()
            Running = Nothing
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application

        ' With the environment variable EXPO_NO_EXCEL set, creating Excel fails with error 429, as COM
        ' does on a PC without Excel.
        Public Sub New()
            If Environment.GetEnvironmentVariable("EXPO_NO_EXCEL") <> "" Then Err.Raise(429)
            Running = Me
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly Owner As Application

        Friend Sub New(ByVal Owner As Application)
            Me.Owner = Owner
        End Sub

        Private Function Open(ByVal ParamArray SheetNames() As String) As Workbook
            Owner.ActiveWorkbook = New Workbook(Owner, SheetNames)
            Return Owner.ActiveWorkbook
        End Function

        Public Function Add() As Workbook
            Dim names(Owner.SheetsInNewWorkbook - 1) As String
            For i = 0 To UBound(names)
                names(i) = "Sheet" & (i + 1)
            Next
            Return Open(names)
        End Function

        ' Opens the text file, read in the current culture's ANSI code page, as a new workbook of one
        ' sheet: its lines from StartRow on, split on tabs, each field converted by the type that
        ' FieldInfo gives its column (general, text or a day/month/year date).
        Public Sub OpenText(ByVal Filename As Object, Optional ByVal Origin As Object = Nothing, Optional ByVal StartRow As Object = 1, Optional ByVal DataType As Object = Nothing, Optional ByVal TextQualifier As Object = Nothing, Optional ByVal ConsecutiveDelimiter As Object = Nothing, Optional ByVal Tab As Object = Nothing, Optional ByVal Semicolon As Object = Nothing, Optional ByVal Comma As Object = Nothing, Optional ByVal Space As Object = Nothing, Optional ByVal Other As Object = Nothing, Optional ByVal OtherChar As Object = Nothing, Optional ByVal FieldInfo As Object = Nothing)
            ' Only Filename, StartRow and FieldInfo are used here. Fields are always split on
            ' tabs, with no text qualifier, whatever Tab, Comma, Semicolon, Space, Other,
            ' OtherChar, TextQualifier or ConsecutiveDelimiter say, whereas Excel honours those
            ' arguments. Leaving FieldInfo out makes this loop throw, while Excel would open every
            ' column as general.
            Dim types As New Dictionary(Of Integer, Integer)
            For Each pair In FieldInfo
                types(pair(0)) = pair(1)
            Next
            Dim sheet As Worksheet = Open(Left(IO.Path.GetFileNameWithoutExtension(Filename), 31)).ActiveSheet
            Dim lines = IO.File.ReadAllLines(Filename, Text.Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.ANSICodePage))
            For r = 1 To lines.Length - StartRow + 1
                Dim fields = Split(lines(StartRow + r - 2), vbTab)
                For c = 1 To fields.Length
                    Dim cell As Range = sheet.Cells(r, c)
                    Dim type As Integer
                    Dim day As Date
                    types.TryGetValue(c, type)
                    If fields(c - 1) = "" Then
                    ElseIf type = XlColumnDataType.xlTextFormat Then
                        cell.NumberFormat = "@"
                        cell.Value = fields(c - 1)
                    ElseIf type = XlColumnDataType.xlDMYFormat AndAlso Date.TryParseExact(fields(c - 1), {"d/M/yyyy", "d/M/yy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, day) Then
                        cell.NumberFormat = "m/d/yy"
                        cell.Value = day
                    Else
                        cell.Value = fields(c - 1)
                    End If
                Next
            Next
        End Sub
    End Class

    Public Class Workbook
        Friend ReadOnly Owner As Application
        Friend ReadOnly Book As New HSSFWorkbook
        Friend ReadOnly Window As New Window(Me)
        ' Cell styles made from another style by one change, by the other style's index and the change.
        Friend ReadOnly Styles As New Dictionary(Of String, SS.ICellStyle)
        Public ReadOnly Property Sheets As New Sheets(Me)

        Friend Sub New(ByVal Owner As Application, ByVal SheetNames() As String)
            Me.Owner = Owner
            For Each name In SheetNames
                Book.CreateSheet(name)
            Next
        End Sub

        Friend ReadOnly Property ActiveSheet As Worksheet
            Get
                Return New Worksheet(Me, Book.GetSheetAt(Book.ActiveSheetIndex))
            End Get
        End Property

        Public Sub SaveAs(Optional ByVal Filename As Object = Nothing, Optional ByVal FileFormat As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal WriteResPassword As Object = Nothing, Optional ByVal ReadOnlyRecommended As Object = Nothing, Optional ByVal CreateBackup As Object = Nothing, Optional ByVal AccessMode As Object = Nothing, Optional ByVal ConflictResolution As Object = Nothing, Optional ByVal AddToMru As Object = Nothing, Optional ByVal TextCodepage As Object = Nothing, Optional ByVal TextVisualLayout As Object = Nothing, Optional ByVal Local As Object = Nothing)
            ' Every argument but Filename is dropped. The file always gets NPOI's .xls layout,
            ' whatever FileFormat says, and no password is set, whereas Excel applies FileFormat,
            ' Password and the other options it is given.
            Using file As New IO.FileStream(Filename, IO.FileMode.Create)
                Book.Write(file)
            End Using
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            ' SaveChanges is ignored and nothing is written: the workbook is only detached from
            ' its Application. Excel saves the workbook first when SaveChanges is True.
            Owner.ActiveWorkbook = Nothing
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly Owner As Workbook

        Friend Sub New(ByVal Owner As Workbook)
            Me.Owner = Owner
        End Sub

        ' A sheet by its name or by its number from 1.
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                ' NPOI's GetSheet gives null for a name that is not in the book, so an unknown
                ' name yields a Worksheet over Nothing that fails only when first used. Excel
                ' raises an error at the lookup itself.
                If TypeOf Index Is String Then Return New Worksheet(Owner, Owner.Book.GetSheet(Index))
                Return New Worksheet(Owner, Owner.Book.GetSheetAt(Index - 1))
            End Get
        End Property

        ' Inserts a new sheet before the active one and makes it the active one.
        Public Function Add() As Object
            Dim book = Owner.Book
            Dim position = book.ActiveSheetIndex
            Dim n = book.NumberOfSheets
            Do
                n = n + 1
            Loop Until book.GetSheet("Sheet" & n) Is Nothing
            book.SetSheetOrder(book.CreateSheet("Sheet" & n).SheetName, position)
            book.SetActiveSheet(position)
            book.SetSelectedTab(position)
            Return Owner.ActiveSheet
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Owner As Workbook
        Friend ReadOnly Sheet As SS.ISheet

        Friend Sub New(ByVal Owner As Workbook, ByVal Sheet As SS.ISheet)
            Me.Owner = Owner
            Me.Sheet = Sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(ByVal value As String)
                Owner.Book.SetSheetName(Owner.Book.GetSheetIndex(Sheet), value)
            End Set
        End Property

        ' Setting a cell sets its value.
        Public Property Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Object
            Get
                Return New Range(Me, RowIndex, ColumnIndex, RowIndex, ColumnIndex)
            End Get
            Set(ByVal value As Object)
                Cells(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        ' The cells from Cell1 to Cell2, which may belong to another sheet.
        Public ReadOnly Property Range(ByVal Cell1 As Object, ByVal Cell2 As Object) As Range
            Get
                Return New Range(Me, DirectCast(Cell1, Range).Row1, DirectCast(Cell1, Range).Column1, DirectCast(Cell2, Range).Row1, DirectCast(Cell2, Range).Column1)
            End Get
        End Property

        Public ReadOnly Property Columns(ByVal Index As Object) As Range
            Get
                ' Index must convert to a whole number, because Range takes Integer columns, so a
                ' column letter such as "B" fails here, while Excel accepts it. The range stops at
                ' row 65536, the .xls limit.
                Return New Range(Me, 1, Index, 65536, Index)
            End Get
        End Property

        Public ReadOnly Property Rows(ByVal Index As Object) As Range
            Get
                Return New Range(Me, Index, 1, Index, 256)
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Sheet)
            End Get
        End Property

        Public ReadOnly Property HPageBreaks As HPageBreaks
            Get
                Return New HPageBreaks(Sheet)
            End Get
        End Property
    End Class

    Public Class Range
        Friend ReadOnly Owner As Worksheet
        Friend ReadOnly Row1, Column1, Row2, Column2 As Integer

        Friend Sub New(ByVal Owner As Worksheet, ByVal Row1 As Integer, ByVal Column1 As Integer, ByVal Row2 As Integer, ByVal Column2 As Integer)
            Me.Owner = Owner
            Me.Row1 = Row1
            Me.Column1 = Column1
            Me.Row2 = Row2
            Me.Column2 = Column2
        End Sub

        Private Function RowAt(ByVal r As Integer) As SS.IRow
            Return If(Owner.Sheet.GetRow(r - 1), Owner.Sheet.CreateRow(r - 1))
        End Function

        ' The NPOI cells of the range, made where missing.
        Private Iterator Function CellsOf() As IEnumerable(Of SS.ICell)
            For r = Row1 To Row2
                Dim cells = RowAt(r)
                For c = Column1 To Column2
                    Yield If(cells.GetCell(c - 1), cells.CreateCell(c - 1))
                Next
            Next
        End Function

        ' Gives each cell a style like its own with one change; each new style is made once.
        Friend Sub Restyle(ByVal Change As String, ByVal Apply As Action(Of SS.ICellStyle))
            For Each cell In CellsOf()
                Dim key = cell.CellStyle.Index & ":" & Change
                Dim style As SS.ICellStyle = Nothing
                If Not Owner.Owner.Styles.TryGetValue(key, style) Then
                    style = Owner.Owner.Book.CreateCellStyle()
                    style.CloneStyleFrom(cell.CellStyle)
                    Apply(style)
                    Owner.Owner.Styles(key) = style
                End If
                cell.CellStyle = style
            Next
        End Sub

        ' As Restyle, for a change of the font.
        Friend Sub Refont(ByVal Change As String, ByVal Apply As Action(Of SS.IFont))
            Restyle("Font." & Change, Sub(style)
                                          Dim font = Owner.Owner.Book.CreateFont()
                                          font.CloneStyleFrom(style.GetFont(Owner.Owner.Book))
                                          Apply(font)
                                          style.SetFont(font)
                                      End Sub)
        End Sub

        ' A text is converted as if typed into the cell, unless the cell's format is text ("@"): a
        ' number or a date of the current culture becomes one.
        Public Property Value As Object
            Get
                Dim cell = CellsOf().First()
                If cell.CellType = SS.CellType.String Then Return cell.StringCellValue
                If cell.CellType <> SS.CellType.Numeric Then Return Nothing
                If SS.DateUtil.IsCellDateFormatted(cell) Then Return cell.DateCellValue
                Return cell.NumericCellValue
            End Get
            Set(ByVal value As Object)
                For Each cell In CellsOf()
                    Dim number As Double
                    Dim day As Date
                    If TypeOf value Is String AndAlso cell.CellStyle.GetDataFormatString() <> "@" Then
                        If Double.TryParse(value, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) Then
                            value = number
                        ElseIf Date.TryParseExact(value, CultureInfo.CurrentCulture.DateTimeFormat.GetAllDateTimePatterns("d"), CultureInfo.CurrentCulture, DateTimeStyles.None, day) Then
                            value = day
                        End If
                    End If
                    If value Is Nothing OrElse Equals(value, "") Then
                        cell.SetCellType(SS.CellType.Blank)
                    ElseIf TypeOf value Is String Then
                        cell.SetCellValue(CStr(value))
                    ElseIf TypeOf value Is Date Then
                        cell.SetCellValue(CDate(value))
                    Else
                        cell.SetCellValue(CDbl(value))
                    End If
                Next
            End Set
        End Property

        ' The value as the cell's format shows it.
        Public ReadOnly Property Text As String
            Get
                Return New SS.DataFormatter().FormatCellValue(CellsOf().First())
            End Get
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(ByVal value As String)
                Restyle("NumberFormat=" & value, Sub(style) style.DataFormat = Owner.Owner.Book.CreateDataFormat().GetFormat(value))
            End Set
        End Property

        ' A format in the notation of the PC's language, kept as NumberFormat keeps it, in English: the
        ' culture's decimal and thousands separators become "." and ",", and Italian's date codes g
        ' (day) and a (year) become d and y.
        Public WriteOnly Property NumberFormatLocal As String
            Set(ByVal value As String)
                Dim culture = CultureInfo.CurrentCulture
                Dim english = ""
                For Each c As String In value
                    If c = culture.NumberFormat.NumberDecimalSeparator Then
                        english &= "."
                    ElseIf c = culture.NumberFormat.NumberGroupSeparator Then
                        english &= ","
                    ElseIf culture.TwoLetterISOLanguageName = "it" Then
                        english &= Replace(Replace(c, "g", "d"), "a", "y")
                    Else
                        english &= c
                    End If
                Next
                NumberFormat = english
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(ByVal value As Object)
                Restyle("HorizontalAlignment=" & value, Sub(style)
                                                             Select Case value
                                                                 Case Constants.xlLeft
                                                                     style.Alignment = SS.HorizontalAlignment.Left
                                                                 Case Constants.xlCenter
                                                                     style.Alignment = SS.HorizontalAlignment.Center
                                                                 Case Constants.xlRight
                                                                     style.Alignment = SS.HorizontalAlignment.Right
                                                             End Select
                                                         End Sub)
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As Object
            Set(ByVal value As Object)
                Restyle("VerticalAlignment=" & value, Sub(style)
                                                           Select Case value
                                                               Case Constants.xlTop
                                                                   style.VerticalAlignment = SS.VerticalAlignment.Top
                                                               Case Constants.xlCenter
                                                                   style.VerticalAlignment = SS.VerticalAlignment.Center
                                                               Case Constants.xlBottom
                                                                   style.VerticalAlignment = SS.VerticalAlignment.Bottom
                                                           End Select
                                                       End Sub)
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(ByVal value As Boolean)
                Restyle("WrapText=" & value, Sub(style) style.WrapText = value)
            End Set
        End Property

        Public WriteOnly Property MergeCells As Boolean
            Set(ByVal value As Boolean)
                ' False does nothing here, while Excel unmerges the cells of the range when
                ' MergeCells is set to False.
                If value Then Owner.Sheet.AddMergedRegion(New CellRangeAddress(Row1 - 1, Row2 - 1, Column1 - 1, Column2 - 1))
            End Set
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Me
            End Get
        End Property

        Public Sub AutoFit()
            For c = Column1 To Column2
                Owner.Sheet.AutoSizeColumn(c - 1)
            Next
        End Sub

        ' In characters, as Excel counts a column's width.
        Public WriteOnly Property ColumnWidth As Double
            Set(ByVal value As Double)
                For c = Column1 To Column2
                    Owner.Sheet.SetColumnWidth(c - 1, CInt(value * 256))
                Next
            End Set
        End Property

        ' In points.
        Public Property RowHeight As Double
            Get
                Return RowAt(Row1).HeightInPoints
            End Get
            Set(ByVal value As Double)
                For r = Row1 To Row2
                    RowAt(r).HeightInPoints = value
                Next
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly Owner As Range

        Friend Sub New(ByVal Owner As Range)
            Me.Owner = Owner
        End Sub

        ' Excel's palette colour n is the .xls palette's colour n + 7.
        Public WriteOnly Property ColorIndex As Integer
            Set(ByVal value As Integer)
                Owner.Restyle("Interior.ColorIndex=" & value, Sub(style)
                                                                   ' Every value, xlNone included, is shifted by 7 and
                                                                   ' gets a solid fill. Excel instead treats xlNone as
                                                                   ' removing the cell's fill.
                                                                   style.FillForegroundColor = value + 7
                                                                   style.FillPattern = SS.FillPattern.SolidForeground
                                                               End Sub)
            End Set
        End Property
    End Class

    Public Class Font
        Private ReadOnly Owner As Range

        Friend Sub New(ByVal Owner As Range)
            Me.Owner = Owner
        End Sub

        ' The style's name in the language of the Italian Excel ("Grassetto") or the English one.
        Public WriteOnly Property FontStyle As String
            Set(ByVal value As String)
                ' Only boldness is read from the name. A style such as "Bold Italic" or "Grassetto
                ' Corsivo" makes the text bold but not italic here, whereas Excel applies both
                ' parts.
                Bold = InStr(value, "Grassetto", CompareMethod.Text) > 0 Or InStr(value, "Bold", CompareMethod.Text) > 0
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Integer
            Set(ByVal value As Integer)
                Owner.Refont("ColorIndex=" & value, Sub(font) font.Color = value + 7)
            End Set
        End Property

        Public WriteOnly Property Name As String
            Set(ByVal value As String)
                Owner.Refont("Name=" & value, Sub(font) font.FontName = value)
            End Set
        End Property

        Public WriteOnly Property Size As Double
            Set(ByVal value As Double)
                Owner.Refont("Size=" & value, Sub(font) font.FontHeight = value * 20)
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean
            Set(ByVal value As Boolean)
                Owner.Refont("Bold=" & value, Sub(font) font.IsBold = value)
            End Set
        End Property

        Public WriteOnly Property Italic As Boolean
            Set(ByVal value As Boolean)
                Owner.Refont("Italic=" & value, Sub(font) font.IsItalic = value)
            End Set
        End Property

        Public WriteOnly Property Underline As Boolean
            Set(ByVal value As Boolean)
                Owner.Refont("Underline=" & value, Sub(font) font.Underline = If(value, SS.FontUnderlineType.Single, SS.FontUnderlineType.None))
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly Owner As Range

        Friend Sub New(ByVal Owner As Range)
            Me.Owner = Owner
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As XlBordersIndex) As Border
            Get
                Return New Border(Owner, Index)
            End Get
        End Property

        ' Every edge of every cell.
        Public WriteOnly Property Weight As XlBorderWeight
            Set(ByVal value As XlBorderWeight)
                For Each edge In {XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeRight}
                    Item(edge).Weight = value
                Next
            End Set
        End Property
    End Class

    Public Class Border
        Private ReadOnly Owner As Range
        Private ReadOnly Index As XlBordersIndex

        Friend Sub New(ByVal Owner As Range, ByVal Index As XlBordersIndex)
            Me.Owner = Owner
            Me.Index = Index
        End Sub

        Public WriteOnly Property Weight As XlBorderWeight
            Set(ByVal value As XlBorderWeight)
                ' Every weight but xlThick becomes a thin line in this stub. Excel draws medium
                ' and hairline weights differently from thin.
                Dim line = If(value = XlBorderWeight.xlThick, SS.BorderStyle.Thick, SS.BorderStyle.Thin)
                Owner.Restyle("Border" & Index & "=" & value, Sub(style)
                                                                  Select Case Index
                                                                      Case XlBordersIndex.xlEdgeLeft
                                                                          style.BorderLeft = line
                                                                      Case XlBordersIndex.xlEdgeTop
                                                                          style.BorderTop = line
                                                                      Case XlBordersIndex.xlEdgeBottom
                                                                          style.BorderBottom = line
                                                                      Case XlBordersIndex.xlEdgeRight
                                                                          style.BorderRight = line
                                                                  End Select
                                                              End Sub)
            End Set
        End Property
    End Class

    ' Margins are set in points and kept in inches.
    Public Class PageSetup
        Private ReadOnly Sheet As SS.ISheet

        Friend Sub New(ByVal Sheet As SS.ISheet)
            Me.Sheet = Sheet
        End Sub

        Public WriteOnly Property Orientation As XlPageOrientation
            Set(ByVal value As XlPageOrientation)
                Sheet.PrintSetup.Landscape = (value = XlPageOrientation.xlLandscape)
            End Set
        End Property

        Public WriteOnly Property TopMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.TopMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property BottomMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.BottomMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property LeftMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.LeftMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property RightMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.RightMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property HeaderMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.HeaderMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property FooterMargin As Double
            Set(ByVal value As Double)
                Sheet.SetMargin(SS.MarginType.FooterMargin, value / 72)
            End Set
        End Property

        Public WriteOnly Property CenterHorizontally As Boolean
            Set(ByVal value As Boolean)
                Sheet.HorizontallyCenter = value
            End Set
        End Property
    End Class

    Public Class HPageBreaks
        Private ReadOnly Sheet As SS.ISheet

        Friend Sub New(ByVal Sheet As SS.ISheet)
            Me.Sheet = Sheet
        End Sub

        ' A page break above the row of the cell Before.
        Public Sub Add(ByVal Before As Object)
            Sheet.SetRowBreak(DirectCast(Before, Range).Row1 - 2)
        End Sub
    End Class

    Public Class Window
        Private ReadOnly Owner As Workbook

        Friend Sub New(ByVal Owner As Workbook)
            Me.Owner = Owner
        End Sub

        Public Property SplitColumn As Integer
        Public Property SplitRow As Integer

        ' Freezes the columns left of SplitColumn and the rows above SplitRow.
        Public WriteOnly Property FreezePanes As Boolean
            Set(ByVal value As Boolean)
                ' False is ignored here, while Excel unfreezes the panes of the window when
                ' FreezePanes is set to False.
                If value Then Owner.ActiveSheet.Sheet.CreateFreezePane(SplitColumn, SplitRow)
            End Set
        End Property
    End Class

    ' Acts on the running Application, as Excel's Global object does.
    Public Class [Global]
        Public ReadOnly Property Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells(RowIndex, ColumnIndex)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveWorkbook.Window
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Application.Running.ActiveWorkbook
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Sheets
            End Get
        End Property
    End Class

    Public Class GlobalClass
        Inherits [Global]
    End Class

    Public Enum Constants
        xlBottom = -4107
        xlCenter = -4108
        xlLeft = -4131
        xlNone = -4142
        xlRight = -4152
        xlTop = -4160
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlThick = 4
    End Enum

    Public Enum XlColumnDataType
        xlGeneralFormat = 1
        xlTextFormat = 2
        xlDMYFormat = 4
    End Enum

    Public Enum XlFileFormat
        xlWorkbookNormal = -4143
    End Enum

    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum

    Public Enum XlPlatform
        xlWindows = 2
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlSaveConflictResolution
        xlLocalSessionChanges = 2
    End Enum

    Public Enum XlTextParsingType
        xlDelimited = 1
    End Enum

    Public Enum XlTextQualifier
        xlTextQualifierDoubleQuote = 1
    End Enum

End Namespace
