Imports System.IO
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports Xunit

''' <summary>
''' Each test writes a tab-separated source with NewFile, runs Expo.exe on it through Start and
''' reads the .xls left beside it. The first line gives one type per column, each ended by a tab,
''' the second gives the titles, and data rows follow.
''' </summary>
Public Class ExportTests

    <Fact>
    Public Sub ExportWritesTheTypedSheetAndRewritesTheSource()
        ' The types are A, 2, D and 0 for four columns, and the trailing empty field puts a tab
        ' after the last type. Data rows carry no trailing tab.
        Dim lines = {Fields("A", "2", "D", "0", ""), Fields("Codice", "Prezzo", "Data", "Quantita", ""), Fields("007", "5.50", "01/02/2024", "7"), Fields("AB2", "1234.5", "15/12/2023", "12")}
        Dim file = NewFile("export.txt", lines)
        ' With no switch this is the plain export. LANG is C, so "5.50" reads with a decimal point
        ' and "01/02/2024" reads as day/month/year, giving 1 February.
        Dim run = Start(file)
        Assert.Equal(0, run.ExitCode)
        ' Empty means no message box came up at all, not just that one was dismissed.
        Assert.Empty(run.Messages)
        Dim book = Workbook(file)
        Dim sheet = book.GetSheetAt(0)
        Assert.Equal("AVES", sheet.SheetName)
        For c = 0 To 3
            Dim title = sheet.GetRow(0).GetCell(c)
            Assert.Equal({"Codice", "Prezzo", "Data", "Quantita"}(c), title.StringCellValue)
            Assert.True(title.CellStyle.GetFont(book).IsBold)
            Assert.Equal(HSSFColor.White.Index, title.CellStyle.GetFont(book).Color)
            ' Every title cell gets bold white text on a red fill.
            Assert.Equal(HSSFColor.Red.Index, title.CellStyle.FillForegroundColor)
        Next
        Dim data = sheet.GetRow(1)
        ' Type A keeps "007" as text with its leading zeros.
        Assert.Equal("007", data.GetCell(0).StringCellValue)
        Assert.Equal(5.5, data.GetCell(1).NumericCellValue)
        Assert.Equal("#,##0.00", data.GetCell(1).CellStyle.GetDataFormatString())
        Assert.True(DateUtil.IsCellDateFormatted(data.GetCell(2)))
        Assert.Equal(New Date(2024, 2, 1), data.GetCell(2).DateCellValue)
        Assert.Equal(7.0, data.GetCell(3).NumericCellValue)
        Assert.Equal("#,##0", data.GetCell(3).CellStyle.GetDataFormatString())
        Assert.Equal(1234.5, sheet.GetRow(2).GetCell(1).NumericCellValue)
        ' The freeze pane sits one row down, below the titles.
        Assert.True(sheet.PaneInformation.IsFreezePane)
        Assert.Equal(1, sheet.PaneInformation.HorizontalSplitPosition)
        ' NewFile ended lines with LF, so the source must come back with the same text and CRLF
        ' endings, as PrintLine writes them.
        Assert.Equal(String.Join(vbCrLf, lines) & vbCrLf, IO.File.ReadAllText(file))
    End Sub

    ' On an Italian PC the formats are given in Italian and kept, as Excel keeps them, in English.
    <Fact>
    Public Sub ItalianFormatsAreKeptInEnglish()
        Dim file = NewFile("italiano.txt", Fields("2", "D", "A", ""), Fields("Prezzo", "Data", "Nota", ""), Fields("1.234,5", "01/02/2024", "x"))
        ' An Italian LANG changes mono's culture, so "1.234,5" reads with a dot for thousands and
        ' a comma for decimals, giving 1234.5.
        Assert.Equal(0, Start(file, Name:="LANG", Value:="it_IT.UTF-8").ExitCode)
        Dim data = Workbook(file).GetSheetAt(0).GetRow(1)
        Assert.Equal(1234.5, data.GetCell(0).NumericCellValue)
        Assert.Equal("#,##0.00", data.GetCell(0).CellStyle.GetDataFormatString())
        Assert.Equal("dd/mm/yyyy", data.GetCell(1).CellStyle.GetDataFormatString())
    End Sub

    ' A "Z" field ends the types read, so the columns after it stay text, and the last column is not
    ' trimmed.
    <Fact>
    Public Sub ZFieldEndsTheTypesAndSkipsTheTrim()
        Dim file = NewFile("z.txt", Fields("A", "Z", "0", ""), Fields("Codice", "Nota", "Numero", ""), Fields("  pad  ", "x", "42"))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        Dim data = book.GetSheetAt(0).GetRow(1)
        ' Column 0 keeps its padding, and the 42 after the Z column is a text cell rather than a
        ' number.
        Assert.Equal("  pad  ", data.GetCell(0).StringCellValue)
        Assert.Equal(CellType.String, data.GetCell(2).CellType)
    End Sub

    ' A type needs a tab after it: the last one without it leaves its column as text.
    <Fact>
    Public Sub ColumnWithoutTypeStaysText()
        ' The type line has no trailing tab, so "0" is not taken as a type, while the title line
        ' keeps its tab.
        Dim file = NewFile("notype.txt", Fields("A", "0"), Fields("Codice", "Numero", ""), Fields("x", "42"))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        Assert.Equal("42", book.GetSheetAt(0).GetRow(1).GetCell(1).StringCellValue)
    End Sub

    <Fact>
    Public Sub SerkeyRowsAreReplacedAndHighlighted()
        ' Row 1 has the marker in its last field, row 2 has it in its first, and row 3 has none.
        Dim file = NewFile("serkey.txt", Fields("A", "2", "A", ""), Fields("Codice", "Prezzo", "Nota", ""),
                           Fields("R1", "1.5", "int=SERKEY"), Fields("int=SERKEY", "2.5", "n"), Fields("R3", "3.5", "n"))
        ' The SERKEY switch makes each "int=SERKEY" field read "SERKEY" and marks its row.
        Dim run = Start(file, "SERKEY")
        Assert.Empty(run.Messages)
        Dim book = Workbook(file)
        Dim sheet = book.GetSheetAt(0)
        Assert.Equal("SERKEY", sheet.GetRow(1).GetCell(2).StringCellValue)
        Assert.Equal("SERKEY", sheet.GetRow(2).GetCell(0).StringCellValue)
        For r = 1 To 3
            For c = 0 To 2
                Dim style = sheet.GetRow(r).GetCell(c).CellStyle
                ' r < 3 holds for rows 1 and 2, the rows that had the marker: each of their cells
                ' is red and bold, and row 3 is plain.
                Assert.Equal(r < 3, style.FillForegroundColor = HSSFColor.Red.Index)
                Assert.Equal(r < 3, style.GetFont(book).IsBold)
            Next
        Next
        ' The replaced row still parses its type-2 field as a number.
        Assert.Equal(2.5, sheet.GetRow(2).GetCell(1).NumericCellValue)
    End Sub

    <Fact>
    Public Sub LastColumnIsTrimmedToTheLastRow()
        Dim file = NewFile("trim.txt", Fields("A", "A", ""), Fields("Codice", "Nota", ""), Fields("R1", "  uno  "), Fields("R2", "  due  "))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        ' Trimming reaches every data row, the last one included.
        Assert.Equal("uno", book.GetSheetAt(0).GetRow(1).GetCell(1).StringCellValue)
        Assert.Equal("due", book.GetSheetAt(0).GetRow(2).GetCell(1).StringCellValue)
    End Sub

    ' Code page 850 letters become their Windows ones, in the source and in the workbook.
    <Fact>
    Public Sub DosAccentedLettersAreMapped()
        ' NewFile writes each character as the byte of its code, so both accented fields hold
        ' single DOS bytes.
        Dim file = NewFile("dos.txt", Fields("A", "A", ""), Fields("Luogo", "Nota", ""), Fields("Citt" & ChrW(&H85), "Perch" & ChrW(&H8A)))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        Assert.Equal("Città", book.GetSheetAt(0).GetRow(1).GetCell(0).StringCellValue)
        Assert.Equal("Perchè", book.GetSheetAt(0).GetRow(1).GetCell(1).StringCellValue)
        ' Latin1 turns each byte into the character of its code, so this checks that the rewritten
        ' source holds the same letters as the workbook as single bytes, tab-separated and ended
        ' by CRLF.
        Assert.Contains("Citt" & ChrW(&HE0) & vbTab & "Perch" & ChrW(&HE8) & vbCrLf, IO.File.ReadAllText(file, Text.Encoding.Latin1))
    End Sub

    ' Error 429 when Excel is created hands the file to OpenOffice, which ends the program.
    <Fact>
    Public Sub WithoutExcelTheExportGoesToOpenOffice()
        ' With EXPO_NO_EXCEL set to 1, the run is expected to take the OpenOffice path.
        Dim file = NewFile("calc.txt", Fields("A", "0", ""), Fields("Codice", "Numero", ""), Fields("x", "42"))
        ' The bytes are kept to show that the source is left as it was, not rewritten with CRLF as
        ' on the Excel path.
        Dim before = IO.File.ReadAllBytes(file)
        Dim run = Start(file, Name:="EXPO_NO_EXCEL", Value:="1")
        Assert.Equal(0, run.ExitCode)
        Assert.Empty(run.Messages)
        ' No .xls appears, because the Calc document created through the service manager holds its
        ' cells only in memory.
        Assert.False(IO.File.Exists(Path.ChangeExtension(file, "xls")))
        Assert.Equal(before, IO.File.ReadAllBytes(file))
    End Sub

    <Fact>
    Public Sub MissingFileShowsTheErrorAndEnds()
        ' A fresh, empty folder, so export.txt cannot exist.
        Dim run = Start(Path.Combine(Directory.CreateTempSubdirectory("expo").FullName, "export.txt"))
        Assert.Equal(0, run.ExitCode)
        ' Error 53 is Visual Basic's file-not-found. The single message box starts with its
        ' number, and the run still exits with 0.
        Assert.StartsWith("ERRORE N° 53", Assert.Single(run.Messages))
    End Sub

End Class
