
' Converts a marked-up text file into an Excel workbook through Office interop. listini reads the
' file line by line, switches between style, sheet and data sections on @ markers, and passes each
' line to CreaStili, AggiungiFoglio or ScriviRiga. Those calls share state through the fields: the
' open Excel instance and workbook, the style table filled by CreaStili, the current sheet name
' and the Excel row counter. After the loop the workbook is saved next to the input as .xls and
' the program ends. ControllaRiga works on the active sheet of oggexcel, and the page-break
' routines work on sheet foglio_Renamed of oWbk.
Imports Microsoft.Office.Interop


Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
    'Variabili utilizzate in questa routine
    Private nomefile As String
    ''' <summary>
    ''' Name of the sheet that listini and the page-break routines look up in oWbk.Sheets.
    ''' </summary>
    Private foglio_Renamed As String
    Private Row As Short
    ''' <summary>
    ''' Excel instance created and quit by listini; oWbk is the workbook it adds.
    ''' </summary>
    Private oExc As Microsoft.Office.Interop.Excel.Application
    Private oWbk As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' Separate Excel instance, read only by ControllaRiga through its active sheet.
    ''' </summary>
    Private oggexcel As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' Styles indexed by the numeric name written before "{", grown by CreaStili.
    ''' </summary>
    Private ArrStili() As style
    Private ArrFogli() As foglio
    ''' <summary>
    ''' Number of the style CreaStili is filling, kept as text and converted with CShort on each
    ''' use.
    ''' </summary>
    Private NomeStile As String
    Private CI As Boolean
    Private CellaMultiplaStile As String
    Private CellaMultipla As String
    Private ExcelLanguageId As Integer
    ''' <summary>
    ''' Replaces only the first cell in row NrRiga whose text equals txtCercato, looking at columns
    ''' 1 to at most 30, and returns whether one was replaced.
    ''' </summary>
    Public Function ControllaRiga(ByVal NrRiga As Short, ByVal NrColonne As Short, ByVal txtCercato As String, ByVal txtReplace As String) As Boolean
        Dim Trovato As Boolean = False
        Dim nc, n1 As Object
        ' Caps the scan at 30 columns: NrColonne 12 checks columns 1 to 12, while NrColonne 45
        ' checks only 1 to 30.
        nc = 30
        If NrColonne <= 30 Then nc = NrColonne
        For n1 = 1 To nc
            ' Compares the cell's displayed text, as formatted, rather than its stored value.
            If oggexcel.ActiveSheet.Cells(NrRiga, n1).Text = txtCercato Then
                oggexcel.ActiveSheet.Cells(NrRiga, n1).Value = txtReplace
                Trovato = True
                Exit For
            End If
            ' Reached only for cells that do not match, and keeps the form responsive during the
            ' scan.
            System.Windows.Forms.Application.DoEvents()
        Next n1
        Return Trovato
    End Function
    Public Sub listini(ByVal nomefile As String)
        On Error GoTo err
        Dim num As String
        Dim a As Short
        Dim riga, b As Object
        Dim posizione As Object
        Dim tipo As String
        ' FreeFile picks an unused file number for the VB file I/O calls below.
        a = FreeFile()
        oExc = New Excel.ApplicationClass
        ExcelLanguageId = oExc.LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDInstall)
        oWbk = oExc.Workbooks.Add
        ReDim ArrFogli(0)
        b = 0
        Row = 0
        FileOpen(a, nomefile, OpenMode.Input)
        Do While EOF(a) = False
            riga = LineInput(a)
            ' Every "|5" is stripped before the line is classified, so it never reaches the
            ' markers or the data.
            riga = Replace(riga, "|5", "")
            System.Windows.Forms.Application.DoEvents()

            ' Counts every line read, markers included; the error handler reports this count.
            b = b + 1
            ' Marker lines only set tipo and then fall into the Select below. "@STILE_INI" has no
            ' "{" or "=" for CreaStili to act on, "@DATI" is skipped because it starts with "@",
            ' and a "@FOGLIO_INI" line goes to AggiungiFoglio with any text after its first 11
            ' characters.
            If Trim(riga) = "@STILE_INI" Then
                tipo = "Stile"
            ElseIf Mid(Trim(riga), 1, 11) = "@FOGLIO_INI" Then
                tipo = "Foglio"
                Row = 0
            ElseIf Trim(riga) = "@DATI" Then
                tipo = "Dati"
            ElseIf Trim(riga) = "@PAGE" Then
                ' @PAGE leaves tipo unchanged and adds a horizontal break above row Row+1, so the
                ' next row written starts a new printed page.
                oWbk.Sheets(foglio_Renamed).HPageBreaks.Add(Before:=UpgradeSupport.ExcelGlobal_definst.Cells(Row + 1, 1))
            End If
            ' tipo stays unset until the first marker, so any lines before that marker match no
            ' Case and are ignored.
            Select Case tipo
                Case "Stile"
                    CreaStili(riga)
                Case "Foglio"
                    AggiungiFoglio(riga)
                Case "Dati"
                    ' Other @ lines inside Dati, such as @PAGE, are ignored here.
                    If Mid(riga, 1, 1) <> "@" Then
                        If CI = True Then
                            CellaMultipla = CellaMultipla & riga & vbNewLine
                        Else
                            Row = Row + 1
                            ScriviRiga(riga)
                        End If
                    ElseIf LCase(Mid(riga, 1, 3)) = "@ci" Or LCase(Mid(riga, 1, 3)) = "@cf" Then
                        If LCase(Mid(riga, 1, 3)) = "@ci" Then
                            CI = True
                            ' For example, "@ci|12" gives posizione 4 and the style "|12". A line
                            ' without "|" gives 0, which Mid rejects, so control jumps to err.
                            posizione = InStr(riga, "|")
                            CellaMultiplaStile = Mid(riga, posizione, 3)
                        Else
                            ' For example, lines "A" and "B" between "@ci|12" and "@cf" become one
                            ' row written from "A" & vbNewLine & "B" & vbNewLine & "|12".
                            Row = Row + 1
                            CellaMultipla = Replace(CellaMultipla, "|5", "")
                            CellaMultipla = Replace(CellaMultipla, vbTab, "")
                            ScriviRiga(CellaMultipla & CellaMultiplaStile)
                            CellaMultipla = ""
                            CellaMultiplaStile = ""
                            CI = False
                        End If
                    End If
            End Select
        Loop

        ' Swaps the last three characters of the path for "xls", so "listino.txt" becomes
        ' "listino.xls".
        num = Mid(nomefile, 1, Len(nomefile) - 3)
        num = num & "xls"
        ' Removing an existing file first means SaveAs always writes to a path that does not yet
        ' exist.
        If IO.File.Exists(num) Then
            IO.File.Delete(num)
        End If
        oWbk.SaveAs(num, , , , , , Excel.XlSaveAsAccessMode.xlNoChange, Excel.XlSaveConflictResolution.xlLocalSessionChanges, , , , )
        oWbk.Close(SaveChanges:=False)

        oExc.Quit()
        oExc = Nothing
        oWbk = Nothing
        ' Hands the saved path to SetExcelVisible after this Excel instance has quit; the End that
        ' follows terminates the whole application.
        SetExcelVisible("open", num, Nothing, Nothing, SW_NORMAL)
        End
err:
        ' Any runtime error above lands here. Excel is released without saving, and the message
        ' shows the section, Excel row, file line count and current line before End stops the
        ' application.
        If Not oWbk Is Nothing Then oWbk.Close(SaveChanges:=False)

        If Not oExc Is Nothing Then oExc.Quit()
        oExc = Nothing
        oWbk = Nothing
        MsgBox("Listini" & vbNewLine & "Tipo: " & tipo & vbNewLine & "NrRiga Excel: " & Row & "|NrRiga file: " & b & vbNewLine & "Riga: " & riga & vbNewLine & Err.Description)
        End
    End Sub
    ''' <summary>
    ''' Shows one message box for each vertical page break on sheet foglio_Renamed, giving its
    ''' column number.
    ''' </summary>
    Sub controllaPageBreaks()
        Dim numpage As Short
        Dim j As Short = 0
        For j = 1 To oWbk.Sheets(foglio_Renamed).VPageBreaks.Count
            numpage = oWbk.Sheets(foglio_Renamed).VPageBreaks(j).Location.Column
            MsgBox("PageBreaks alla colonna: " & numpage)
        Next j
    End Sub
    Sub EliminaPageBreaks()
        Dim j As Short = 0
        ' Clears the breaks on columns I, J and K once for each vertical break found, until the
        ' clearing has shrunk the collection below j.
        For j = 1 To oWbk.Sheets(foglio_Renamed).VPageBreaks.Count
            ' The For bound is evaluated only once, so the count is read again here to stop once
            ' clearing has removed breaks.
            If j > oWbk.Sheets(foglio_Renamed).VPageBreaks.Count Then Exit For
            ' Setting PageBreak to xlNone removes a manual break at the left edge of that column.
            oWbk.Sheets(foglio_Renamed).Columns("J").PageBreak = Excel.Constants.xlNone
            oWbk.Sheets(foglio_Renamed).Columns("I").PageBreak = Excel.Constants.xlNone
            oWbk.Sheets(foglio_Renamed).Columns("K").PageBreak = Excel.Constants.xlNone
        Next j
        j = 0
        For j = 1 To oWbk.Sheets(foglio_Renamed).HPageBreaks.Count
        Next j
    End Sub
    Public Sub CreaStili(ByVal riga As String)
        Dim a, i, s As String
        ' For "3{", NomeStile becomes "3" and ArrStili grows to indexes 0 to 3, keeping existing
        ' entries. A lower number after a higher one shrinks the array and drops the higher
        ' styles, and a non-numeric name makes CShort fail.
        If InStr(riga, "{") <> 0 Then
            i = InStr(riga, "{")
            NomeStile = Mid(riga, 1, i - 1)
            ReDim Preserve ArrStili(CShort(NomeStile))
        End If
        ' Splits at the first "=" and matches the key ignoring case, so "Font-Size=10=x" sets
        ' FontSize to "10=x". Unknown keys are ignored.
        If InStr(riga, "=") <> 0 Then
            i = InStr(riga, "=")
            a = Mid(riga, 1, i - 1)
            s = Mid(riga, i + 1)
            Select Case LCase(a)
                Case "allineamento_oriz"
                    ArrStili(CShort(NomeStile)).AllineamentoOriz = s
                Case "allineamento_vert"
                    ArrStili(CShort(NomeStile)).AllineamentoVert = s
                Case "background-color"
                    ArrStili(CShort(NomeStile)).BackgroundColor = s
                Case "border"
                    ArrStili(CShort(NomeStile)).Border = s
                Case "color"
                    ArrStili(CShort(NomeStile)).Color = s
                Case "controllo_testo"
                    ArrStili(CShort(NomeStile)).ControlloTesto = s
                Case "font"
                    ArrStili(CShort(NomeStile)).Font = s
                Case "grassetto"
                    ArrStili(CShort(NomeStile)).Grassetto = s
                Case "corsivo"
                    ArrStili(CShort(NomeStile)).Corsivo = s
                Case "sottolineato"
                    ArrStili(CShort(NomeStile)).Sottolineato = s
                Case "font-size"
                    ArrStili(CShort(NomeStile)).FontSize = s
                Case "unionecelle"
                    ArrStili(CShort(NomeStile)).UnioneCelle = s
                Case "row-size"
                    ArrStili(CShort(NomeStile)).RowSize = s
                Case "tipo"
                    ArrStili(CShort(NomeStile)).Tipo = s
                Case "valuta"
                    ArrStili(CShort(NomeStile)).Valuta = s
                Case "decimali"
                    ArrStili(CShort(NomeStile)).Decimali = s
                Case "testo_capo"
                    ArrStili(CShort(NomeStile)).TestoCapo = s
                Case "borderleft"
                    ArrStili(CShort(NomeStile)).BorderLeft = s
                Case "borderright"
                    ArrStili(CShort(NomeStile)).BorderRight = s
                Case "bordertop"
                    ArrStili(CShort(NomeStile)).BorderTop = s
                Case "borderdown"
                    ArrStili(CShort(NomeStile)).BorderDown = s
                Case "margintop_print"
                    ArrStili(CShort(NomeStile)).MarginTop = s
                Case "margindown_print"
                    ArrStili(CShort(NomeStile)).MarginDown = s
                Case "marginleft_print"
                    ArrStili(CShort(NomeStile)).MarginLeft = s
                Case "marginright_print"
                    ArrStili(CShort(NomeStile)).MarginRight = s
                Case "headermargin_print"
                    ArrStili(CShort(NomeStile)).HeaderMargin = s
                Case "footermargin_print"
                    ArrStili(CShort(NomeStile)).FooterMargin = s
                Case "orizalign_print"
                    ArrStili(CShort(NomeStile)).OrizAlign = s
            End Select
        End If
    End Sub
End Class
