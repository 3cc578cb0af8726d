' These two procedures turn text directive lines into Excel output through Office interop.
' AggiungiFoglio is called once per line and collects sheet settings in ArrFogli(0). A
' "name|style" line copies margins and alignment from ArrStili, and "KEY=value" lines set the
' name, orientation or column widths. The line "@FOGLIO_FIN" creates the worksheet, applies
' whatever was collected and resets ArrFogli, so every settings line for a sheet must arrive
' before it. ScriviRiga splits a tab-separated row and hands each cell, with its 1-based column,
' to ScriviCella.
Option Strict Off
Option Explicit On
Imports Excel = Microsoft.Office.Interop.Excel
Partial Friend Class Form1
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Counter for default sheet names used when NOME is empty; as a Short field it starts at 0, so
    ''' the first default name is "Hotel0", then "Hotel1".
    ''' </summary>
    Dim NrFoglio As Short
	Public Sub AggiungiFoglio(ByVal riga As String)
		'INPUT: nome_foglio|stile
		Dim riga_temp As String
        Dim stile As Short
        Dim pos, p1 As Short
		Dim criterio_temp As String
		Dim larghezza_temp As Short
		Dim array_larghezza() As String
        Dim k As Short
        Dim i As Short
        Dim a As String
        Dim val_temp As String
		' The style index is all text after the first "|", e.g. "Sheet|3" reads ArrStili(3); the
		' text before the bar is not used here.
		If InStr(riga, "|") Then
			pos = InStr(riga, "|")
            stile = CShort(Mid(riga, pos + 1))
			ArrFogli(0).FooterMargin = ArrStili(stile).FooterMargin
			ArrFogli(0).HeaderMargin = ArrStili(stile).HeaderMargin
			ArrFogli(0).MarginDown = ArrStili(stile).MarginDown
			ArrFogli(0).MarginLeft = ArrStili(stile).MarginLeft
			ArrFogli(0).MarginRight = ArrStili(stile).MarginRight
			ArrFogli(0).MarginTop = ArrStili(stile).MarginTop
			ArrFogli(0).OrizAlign = ArrStili(stile).OrizAlign
		End If
		If InStr(riga, "=") Then
			pos = InStr(riga, "=")
			' The key is the text before the first "=" and the value is the text after it, e.g.
			' "ORIENTAMENTO=ORIZZONTALE"; unrecognised keys are ignored.
			riga_temp = Mid(riga, 1, pos - 1)
			val_temp = Mid(riga, pos + 1)
			Select Case riga_temp
				Case "NOME"
					If val_temp = "" Then
                        ArrFogli(0).Nome = "Hotel" & NrFoglio
                        ' foglio_Renamed keeps the name because the margin settings at
                        ' "@FOGLIO_FIN" look the sheet up by name in oWbk.
                        foglio_Renamed = ArrFogli(0).Nome
                        NrFoglio = NrFoglio + 1
                    Else
						ArrFogli(0).Nome = val_temp
                        foglio_Renamed = ArrFogli(0).Nome

                    End If
				Case "ORIENTAMENTO"
					ArrFogli(0).Orientamento = val_temp
				Case "LARGHEZZA_COLONNA"
					ArrFogli(0).LarghezzaColonne = val_temp
				Case Else
			End Select
		End If
        If riga = "@FOGLIO_FIN" Then
            Dim newSheet As Excel.Worksheet = UpgradeSupport.ExcelGlobal_definst.Sheets.Add()
            newSheet.Name = ArrFogli(0).Nome
            ' Orientation is changed only when a value was given; any value other than
            ' ORIZZONTALE, in any letter case, gives portrait.
            If ArrFogli(0).Orientamento <> "" Then
                If UCase(ArrFogli(0).Orientamento) = "ORIZZONTALE" Then
                    newSheet.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape
                Else
                    newSheet.PageSetup.Orientation = Excel.XlPageOrientation.xlPortrait
                End If
            End If
            ' Margins are stored in centimetres and converted to points; empty fields leave the
            ' sheet's existing setting unchanged.
            If ArrFogli(0).FooterMargin <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.FooterMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).FooterMargin))
            End If
            If ArrFogli(0).HeaderMargin <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.HeaderMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).HeaderMargin))
            End If
            If ArrFogli(0).MarginTop <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.TopMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).MarginTop))
            End If
            If ArrFogli(0).MarginLeft <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.LeftMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).MarginLeft))
            End If
            If ArrFogli(0).MarginDown <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.BottomMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).MarginDown))
            End If
            If ArrFogli(0).MarginRight <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.RightMargin = oExc.CentimetersToPoints(CDbl(ArrFogli(0).MarginRight))
            End If
            If ArrFogli(0).OrizAlign <> "" Then
                oWbk.Sheets(foglio_Renamed).PageSetup.CenterHorizontally = CBool(ArrFogli(0).OrizAlign)
            End If
            If ArrFogli(0).LarghezzaColonne <> "" Then
                ' The value is a ";"-separated list of "column:width" entries; entries without ":"
                ' are skipped.
                array_larghezza = Split(ArrFogli(0).LarghezzaColonne, ";")
                For k = 0 To UBound(array_larghezza)
                    a = array_larghezza(k)
                    p1 = -1
                    If InStr(a, ":") Then
                        p1 = InStr(a, ":")
                        criterio_temp = Mid(a, 1, p1 - 1)
                        larghezza_temp = CShort(Mid(a, p1 + 1))
                        ' A 2-character column part is one column, e.g. "03:12" sets column 3 to
                        ' 12. A 5-character part is a range read from characters 1–2 and 4–5, e.g.
                        ' "02-05:10" sets columns 2 to 5. Other lengths are ignored.
                        If Len(criterio_temp) = 2 Then
                            newSheet.Columns(CShort(criterio_temp)).ColumnWidth = larghezza_temp
                        ElseIf Len(criterio_temp) = 5 Then
                            For i = CShort(Mid(criterio_temp, 1, 2)) To CShort(Mid(criterio_temp, 4, 2))
                                newSheet.Columns(i).ColumnWidth = larghezza_temp
                            Next i
                        End If
                    End If
                Next k
            End If
            'riinizializzo array_fogli
            ReDim ArrFogli(0)
        End If

    End Sub
    Public Sub ScriviRiga(ByVal riga As String)
        If LCase(Trim(Mid(riga, 1, 3))) = "@cf" Then
        End If
        ' Each cell at index scan is written to column scan+1, so a blank cell is skipped but
        ' still takes up its column.
        Dim array_celle() As String = Split(Trim(riga), vbTab)
        Dim scan As Short
        Dim test As String
        Dim desc As String
        Dim pos As Short
        For scan = 0 To UBound(array_celle)
            ' "text|tag" passes both trimmed parts, e.g. "Total | B" gives ScriviCella(col,
            ' "Total", "B"); cells without a bar pass their untrimmed text with an empty second
            ' argument.
            If InStr(array_celle(scan), "|") Then

                pos = InStr(array_celle(scan), "|")
                desc = Trim(Mid(array_celle(scan), 1, pos - 1))
                test = Trim(Mid(array_celle(scan), pos + 1))
                ScriviCella(scan + 1, desc, test)
            Else
                If Trim(array_celle(scan)) <> "" Then
                    desc = array_celle(scan)
                    ScriviCella(scan + 1, desc, "")
                End If
            End If
        Next
    End Sub
End Class
