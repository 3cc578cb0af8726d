Imports System.IO
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports Xunit

Public Class ExportTests

    <Fact>
    Public Sub ExportWritesTheTypedSheetAndRewritesTheSource()
        Dim lines = {Fields("A", "2", "D", "0", ""), Fields("Codice", "Prezzo", "Data", "Quantita", ""), Fields("007", "5.50", "01/02/2024", "7"), Fields("AB2", "1234.5", "15/12/2023", "12")}
        Dim file = NewFile("export.txt", lines)
        Dim run = Start(file)
        Assert.Equal(0, run.ExitCode)
        Assert.Empty(run.Messages)
        Dim book = Workbook(file)
        Dim sheet = book.GetSheetAt(0)
        Assert.Equal("AVES", sheet.SheetName)
        For c = 0 To 3
            Dim title = sheet.GetRow(0).GetCell(c)
            Assert.Equal({"Codice", "Prezzo", "Data", "Quantita"}(c), title.StringCellValue)
            Assert.True(title.CellStyle.GetFont(book).IsBold)
            Assert.Equal(HSSFColor.White.Index, title.CellStyle.GetFont(book).Color)
            Assert.Equal(HSSFColor.Red.Index, title.CellStyle.FillForegroundColor)
        Next
        Dim data = sheet.GetRow(1)
        Assert.Equal("007", data.GetCell(0).StringCellValue)
        Assert.Equal(5.5, data.GetCell(1).NumericCellValue)
        Assert.Equal("#,##0.00", data.GetCell(1).CellStyle.GetDataFormatString())
        Assert.True(DateUtil.IsCellDateFormatted(data.GetCell(2)))
        Assert.Equal(New Date(2024, 2, 1), data.GetCell(2).DateCellValue)
        Assert.Equal(7.0, data.GetCell(3).NumericCellValue)
        Assert.Equal("#,##0", data.GetCell(3).CellStyle.GetDataFormatString())
        Assert.Equal(1234.5, sheet.GetRow(2).GetCell(1).NumericCellValue)
        Assert.True(sheet.PaneInformation.IsFreezePane)
        Assert.Equal(1, sheet.PaneInformation.HorizontalSplitPosition)
        Assert.Equal(String.Join(vbCrLf, lines) & vbCrLf, IO.File.ReadAllText(file))
    End Sub

    ' A "Z" field ends the types read, so the columns after it stay text, and the last column is not
    ' trimmed.
    <Fact>
    Public Sub ZFieldEndsTheTypesAndSkipsTheTrim()
        Dim file = NewFile("z.txt", Fields("A", "Z", "0", ""), Fields("Codice", "Nota", "Numero", ""), Fields("  pad  ", "x", "42"))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        Dim data = book.GetSheetAt(0).GetRow(1)
        Assert.Equal("  pad  ", data.GetCell(0).StringCellValue)
        Assert.Equal(CellType.String, data.GetCell(2).CellType)
    End Sub

    ' A type needs a tab after it: the last one without it leaves its column as text.
    <Fact>
    Public Sub ColumnWithoutTypeStaysText()
        Dim file = NewFile("notype.txt", Fields("A", "0"), Fields("Codice", "Numero", ""), Fields("x", "42"))
        Assert.Equal(0, Start(file).ExitCode)
        Dim book = Workbook(file)
        Assert.Equal("42", book.GetSheetAt(0).GetRow(1).GetCell(1).StringCellValue)
    End Sub

    <Fact>
    Public Sub MissingFileShowsTheErrorAndEnds()
        Dim run = Start(Path.Combine(Directory.CreateTempSubdirectory("expo").FullName, "export.txt"))
        Assert.Equal(0, run.ExitCode)
        Assert.StartsWith("ERRORE N° 53", Assert.Single(run.Messages))
    End Sub

End Class
