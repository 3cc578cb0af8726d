Imports System.IO
Imports NPOI.SS.UserModel
Imports Xunit

Public Class PriceListTests

    <Fact>
    Public Sub PriceListWritesTheStyledSheetsAndOpensThem()
        ' Style 1 is bold, 14 point, fill 6, border 2, two decimals and a top print margin of 2,
        ' while style 2 only merges cells. In @DATI a "|n" suffix applies style n, @ci| to @cf
        ' gathers lines into one cell, and @PAGE breaks the page.
        Dim file = NewFile("listino.txt", "@STILE_INI", "1{", "grassetto=True", "font-size=14", "background-color=6", "border=2", "decimali=2", "margintop_print=2", "}",
                           "2{", "unionecelle=01-03-03", "}", "@FOGLIO_INI|1", "NOME=Listino", "ORIENTAMENTO=ORIZZONTALE", "LARGHEZZA_COLONNA=01:30;02-03:12", "@FOGLIO_FIN",
                           "@DATI", Fields("Camera doppia", "120.5|1"), "Pacchetto|2", "Dopo il blocco", "@ci|", "Riga uno", "Riga due", "@cf", "@PAGE", "Ultima")
        ' xdg-open, which opens the workbook, is replaced by a script that writes down its argument.
        Dim opened = Path.Combine(Path.GetDirectoryName(file), "opened")
        IO.File.WriteAllText(Path.Combine(Path.GetDirectoryName(file), "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & opened & """" & vbLf)
        IO.File.SetUnixFileMode(Path.Combine(Path.GetDirectoryName(file), "xdg-open"), UnixFileMode.UserRead Or UnixFileMode.UserExecute)
        ' The script's folder goes first on PATH so that it shadows the real xdg-open.
        Dim run = Start(file, "LISTINI", "PATH", Path.GetDirectoryName(file) & ":" & Environment.GetEnvironmentVariable("PATH"))
        Assert.Equal(0, run.ExitCode)
        Assert.Empty(run.Messages)
        Dim book = Workbook(file)
        Dim sheet = book.GetSheet("Listino")
        Assert.True(sheet.PrintSetup.Landscape)
        ' The margin of 2 is read in centimetres and stored in inches.
        Assert.Equal(2 / 2.54, sheet.GetMargin(MarginType.TopMargin), 6)
        ' Widths are in 1/256 of a character: column 1 gets 30, and the range 02-03 gives columns
        ' 2 and 3 a width of 12.
        Assert.Equal({30 * 256, 12 * 256, 12 * 256}, {sheet.GetColumnWidth(0), sheet.GetColumnWidth(1), sheet.GetColumnWidth(2)})
        Assert.Equal("Camera doppia", sheet.GetRow(0).GetCell(0).StringCellValue)
        Dim price = sheet.GetRow(0).GetCell(1)
        Assert.Equal(120.5, price.NumericCellValue)
        ' decimali=2 gives a euro format with two decimals.
        Assert.Equal("€ #,##0.00", price.CellStyle.GetDataFormatString())
        Assert.True(price.CellStyle.GetFont(book).IsBold)
        Assert.Equal(14, price.CellStyle.GetFont(book).FontHeightInPoints)
        ' The fill index is the style's colour plus 7, so 6 becomes 13.
        Assert.Equal(6 + 7, price.CellStyle.FillForegroundColor)
        ' border=2 maps to a thick border.
        Assert.Equal(BorderStyle.Thick, price.CellStyle.BorderBottom)
        ' Pacchetto's cell A2 is the top left of the merge: unionecelle=01-03-03 spans columns A
        ' to C over three rows, giving A2:C4.
        Assert.Equal("A2:C4", sheet.GetMergedRegion(0).FormatAsString())
        Assert.Equal("Pacchetto", sheet.GetRow(1).GetCell(0).StringCellValue)
        ' The next line lands on row index 4, just below the merged block.
        Assert.Equal("Dopo il blocco", sheet.GetRow(4).GetCell(0).StringCellValue)
        ' Each gathered line ends with CRLF inside the one cell.
        Assert.Equal("Riga uno" & vbCrLf & "Riga due" & vbCrLf, sheet.GetRow(5).GetCell(0).StringCellValue)
        ' @PAGE puts the break at row index 5, the gathered cell, and Ultima follows on the next
        ' row.
        Assert.Equal({5}, sheet.RowBreaks)
        Assert.Equal("Ultima", sheet.GetRow(6).GetCell(0).StringCellValue)
        ' The opener may still be running after Expo exits, so the test waits up to 5 seconds (50
        ' times 100 ms) for its file.
        For i = 1 To 50
            If IO.File.Exists(opened) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(Path.ChangeExtension(file, "xls"), IO.File.ReadAllText(opened).Trim())
    End Sub

    <Fact>
    Public Sub BlankSheetNameGivesHotel0()
        ' An empty NOME leaves the sheet named Hotel0.
        Dim file = NewFile("hotel.txt", "@FOGLIO_INI", "NOME=", "@FOGLIO_FIN", "@DATI", "Roma")
        Start(file, "LISTINI")
        Assert.Equal("Roma", Workbook(file).GetSheet("Hotel0").GetRow(0).GetCell(0).StringCellValue)
    End Sub

    ' On an Italian PC the euro format is given in Italian and kept, as Excel keeps it, in English.
    <Fact>
    Public Sub ItalianEuroFormatIsKeptInEnglish()
        ' "120,5" uses the Italian decimal comma.
        Dim file = NewFile("prezzi.txt", "@STILE_INI", "1{", "decimali=2", "}", "@FOGLIO_INI", "NOME=Listino", "@FOGLIO_FIN", "@DATI", "120,5|1")
        Start(file, "LISTINI", "LANG", "it_IT.UTF-8")
        Dim price = Workbook(file).GetSheet("Listino").GetRow(0).GetCell(0)
        Assert.Equal(120.5, price.NumericCellValue)
        Assert.Equal("€ #,##0.00", price.CellStyle.GetDataFormatString())
    End Sub

    ' A style name must be a number; the message tells where the bad line is, and nothing is saved.
    <Fact>
    Public Sub BadLineShowsWhereItIsAndSavesNothing()
        Dim file = NewFile("errato.txt", "@STILE_INI", "x{", "grassetto=True", "}")
        Dim run = Start(file, "LISTINI")
        Assert.Equal(0, run.ExitCode)
        Dim message = Assert.Single(run.Messages)
        Assert.Contains("Tipo: Stile", message)
        Assert.Contains("NrRiga file: 2", message)
        Assert.Contains("Riga: x{", message)
        Assert.False(IO.File.Exists(Path.ChangeExtension(file, "xls")))
    End Sub

End Class
