' Writes one value into the worksheet cell at the form's shared Row and a given column, and can
' first apply a numbered style from ArrStili to that cell. Its single method uses form state: the
' workbook oWbk, the sheet foglio_Renamed, the current Row and ExcelLanguageId. Each non-empty
' field of the chosen style runs its own formatting step, in a fixed order: alignment, colours,
' borders, font, merge, row height, number format, wrap, and then the value itself. A merge that
' spans several rows moves Row forward, so later calls carry on from the last row of the merged
' block.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' stile is the style's index held as text. CShort turns it into the ArrStili index, so text
	''' that is not a number fails on the first lookup. Style fields are strings, and an empty field
	''' means that property is left as Excel has it.
	''' </summary>
	Public Sub ScriviCella(ByVal colonna As Short, ByVal valore As String, Optional ByVal stile As String = "")
		Dim sTipoAllineamento As String
		Dim intPosX As Short
		Dim intPosY As Short
		Dim unione As Short
        Dim Altezzariga As Double
		' With an empty stile only the value is written, and the row height step at the end runs.
		If stile <> "" Then
			'allineamento orizzontale
			If ArrStili(CShort(stile)).AllineamentoOriz <> "" Then
				' The horizontal alignment is lowercased before it is compared, so "Centro"
				' matches. Text other than the three Italian words sets no alignment.
				sTipoAllineamento = LCase(ArrStili(CShort(stile)).AllineamentoOriz)
				If sTipoAllineamento = "centro" Then
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
				ElseIf sTipoAllineamento = "destra" Then 
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlRight
				ElseIf sTipoAllineamento = "sinistra" Then 
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlLeft
				End If
			End If
			
			
			'allineamento verticale
			If ArrStili(CShort(stile)).AllineamentoVert <> "" Then
                ' Unlike the horizontal case, this text is not lowercased, so only exactly
                ' "basso", "centro" or "alto" has any effect.
                sTipoAllineamento = ArrStili(CShort(stile)).AllineamentoVert
				If sTipoAllineamento = "basso" Then
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlBottom
				ElseIf sTipoAllineamento = "centro" Then 
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlCenter
				ElseIf sTipoAllineamento = "alto" Then 
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).VerticalAlignment = Microsoft.Office.Interop.Excel.Constants.xlTop
				End If
			End If
			
			
			'Colore dello sfondo
			If ArrStili(CShort(stile)).BackgroundColor <> "" Then
				' The value is an index into Excel's colour palette (ColorIndex), not an RGB
				' colour, and it must convert to Int16.
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Interior.ColorIndex = CType(ArrStili(CShort(stile)).BackgroundColor, System.Int16)
			End If
			
			
			'Bordi
			If ArrStili(CShort(stile)).Border <> "" Then
				' When the style has no merge spec, the border goes on the single cell. Otherwise
				' it goes across the columns named in UnioneCelle, on row Row only, because the
				' merge step below has not run yet.
				If ArrStili(CShort(stile)).UnioneCelle = "" Then
                    ' Only the numeric value 2 gives a thick border. Any other number gives a thin
                    ' one, and text that is not a number makes CDbl throw.
                    If CDbl(ArrStili(CShort(stile)).Border) = 2 Then
                        'riga bold
                        oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders.Weight = XlBorderWeight.xlThick
                    Else
                        oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders.Weight = XlBorderWeight.xlThin
                    End If
                    
                    
				Else
					intPosX = 0
					intPosY = 0
					' UnioneCelle is read as fixed-width fields: characters 1-2 give the start
					' column and characters 4-5 the end column. For example, "02;05;03" gives
					' columns 2 to 5, and the characters in positions 3 and 6 are skipped.
					If IsNumeric(Mid(ArrStili(CShort(stile)).UnioneCelle, 1, 2)) Then
						intPosX = CType(Mid(ArrStili(CShort(stile)).UnioneCelle, 1, 2), System.Int16)
					End If
					If IsNumeric(Mid(ArrStili(CShort(stile)).UnioneCelle, 4, 2)) Then
						intPosY = CType(Mid(ArrStili(CShort(stile)).UnioneCelle, 4, 2), System.Int16)
					End If
                    If CDbl(ArrStili(CShort(stile)).Border) = 2 Then
                        ' If either column field is not numeric, it stays 0 and no range border is
                        ' drawn.
                        If intPosX <> 0 And intPosY <> 0 Then
                            oWbk.Sheets(foglio_Renamed).Range(UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosX), UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosY)).Borders.Weight = XlBorderWeight.xlThick
                        End If
                    Else
                        If intPosX <> 0 And intPosY <> 0 Then
                            oWbk.Sheets(foglio_Renamed).Range(UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosX), UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosY)).Borders.Weight = XlBorderWeight.xlThin
                        End If
                    End If
				End If
			End If
			
			
			'Bordo basso
			If ArrStili(CShort(stile)).BorderDown <> "" Then
                ' The edge borders follow the same rule: 2 gives thick, any other number gives
                ' thin.
                If CDbl(ArrStili(CShort(stile)).BorderDown) = 2 Then
                    ''bordo bold
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlThick
                Else
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlThin
                End If
			End If
			
			
			'Bordo alto
			If ArrStili(CShort(stile)).BorderTop <> "" Then
                If CDbl(ArrStili(CShort(stile)).BorderTop) = 2 Then
                    ''bordo bold
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlThick
                Else
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlThin
                End If
			End If
			
			
			'Bordo dx
			If ArrStili(CShort(stile)).BorderRight <> "" Then
                If CDbl(ArrStili(CShort(stile)).BorderRight) = 2 Then
                    ''bordo bold
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlThick
                Else
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeRight).Weight = XlBorderWeight.xlThin
                End If
			End If
			
			
			'Bordo sx
			If ArrStili(CShort(stile)).BorderLeft <> "" Then
                If CDbl(ArrStili(CShort(stile)).BorderLeft) = 2 Then
                    ''bordo bold
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlThick
                Else
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Borders(XlBordersIndex.xlEdgeLeft).Weight = XlBorderWeight.xlThin
                End If
			End If
			
			
			If ArrStili(CShort(stile)).Color <> "" Then
				' Font colour is also a palette ColorIndex that must convert to Int16.
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.ColorIndex = CType(ArrStili(CShort(stile)).Color, System.Int16)
			End If
			
			
			'Controllo testo
			If ArrStili(CShort(stile)).ControlloTesto <> "" Then
			End If
			
			
			'Stile Carattere
			If ArrStili(CShort(stile)).Font <> "" Then
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.Name = ArrStili(CShort(stile)).Font
			End If
			
			
			'Dimensione carattere
			If ArrStili(CShort(stile)).FontSize <> "" Then
				' A font size that is not numeric is skipped silently here, while the boolean
				' fields below are converted with CBool and throw on unrecognised text.
				If IsNumeric(ArrStili(CShort(stile)).FontSize) Then
					oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.Size = CType(ArrStili(CShort(stile)).FontSize, System.Int16)
				End If
			End If
			
			
			'Grassetto
			If ArrStili(CShort(stile)).Grassetto <> "" Then
				' CBool accepts "True"/"False" or numeric text, where 0 is False and anything else
				' is True.
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.Bold = CBool(ArrStili(CShort(stile)).Grassetto)
			End If
			
			
			'Corsivo
			If ArrStili(CShort(stile)).Corsivo <> "" Then
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.Italic = CBool(ArrStili(CShort(stile)).Corsivo)
			End If
			
			
			'Sottolineato
			If ArrStili(CShort(stile)).Sottolineato <> "" Then
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).Font.Underline = CBool(ArrStili(CShort(stile)).Sottolineato)
			End If
			
			
			'unione celle
			If ArrStili(CShort(stile)).UnioneCelle <> "" Then
				' The merge spec adds a third field, characters 7-8, giving how many rows to
				' merge. For "02;05;03" that is 3 rows across columns 2 to 5.
				intPosX = 0
				intPosY = 0
				unione = 0
				If IsNumeric(Mid(ArrStili(CShort(stile)).UnioneCelle, 1, 2)) Then
					intPosX = CType(Mid(ArrStili(CShort(stile)).UnioneCelle, 1, 2), System.Int16)
				End If
				If IsNumeric(Mid(ArrStili(CShort(stile)).UnioneCelle, 4, 2)) Then
					intPosY = CType(Mid(ArrStili(CShort(stile)).UnioneCelle, 4, 2), System.Int16)
				End If
				If IsNumeric(Mid(ArrStili(CShort(stile)).UnioneCelle, 7, 2)) Then
					unione = CType(Mid(ArrStili(CShort(stile)).UnioneCelle, 7, 2), System.Int16)
				End If
				' Both column fields must be numeric to merge. A missing or zero row count merges
				' within row Row only.
				If intPosX <> 0 And intPosY <> 0 Then
					If unione <> 0 Then
                        ' Rows Row to Row + unione - 1 are merged, for example Row 10 with unione
                        ' 3 merges rows 10 to 12. Row then moves on to the block's last row.
                        oWbk.Sheets(foglio_Renamed).Range(UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosX), UpgradeSupport.ExcelGlobal_definst.Cells(Row + unione - 1, intPosY)).MergeCells = True
                        ' Row is not declared here, so the new value outlives this call. The row
                        ' height, number format and wrap steps below use the block's last row, and
                        ' the value goes to its first row.
                        Row = Row + unione - 1
					Else
                        oWbk.Sheets(foglio_Renamed).Range(UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosX), UpgradeSupport.ExcelGlobal_definst.Cells(Row, intPosY)).MergeCells = True
					End If
				End If
			End If
			
			
			'misura riga
			If ArrStili(CShort(stile)).RowSize <> "" Then
                ' After a multi-row merge, Row already points to the block's last row, so the
                ' height is set there.
                oWbk.Sheets(foglio_Renamed).Rows(Row).RowHeight = CDbl(ArrStili(CShort(stile)).RowSize)
			End If
			
			
			'Tipo
			If ArrStili(CShort(stile)).Tipo <> "" Then
			End If
			
			
			'Decimali
			If ArrStili(CShort(stile)).Decimali <> "" Then
                ' The Decimali text is compared with the numbers 0 to 6. Any other value leaves
                ' the format unchanged, but the value is still written as a number below. For
                ' example, Decimali "2" with a non-Italian Excel gives "€ #,##0.00".
                Select Case ArrStili(CShort(stile)).Decimali

                    Case 0
						'zero decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            ' With Italian Excel, NumberFormatLocal takes the local notation, with
                            ' a dot for thousands and a comma for decimals. The other branch uses
                            ' NumberFormat with comma thousands and a dot for decimals.
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0"
                        End If
                    Case 1
						'uno decimale
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,0"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.0"
                        End If
                    Case 2
						'Due decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,00"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.00"
                        End If
                    Case 3
						'tre decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,000"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.000"
                        End If
                    Case 4
						'quattro decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,0000"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.0000"
                        End If
                    Case 5
						'cinque decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,00000"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.00000"
                        End If
                    Case 6
						'sei decimali
						If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormatLocal = "€ #.##0,000000"
						Else
                            oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).NumberFormat = "€ #,##0.000000"
                        End If
                End Select
			End If
			
			
			'Testo a capo
			If ArrStili(CShort(stile)).TestoCapo <> "" Then
                oWbk.Sheets(foglio_Renamed).Cells(Row, colonna).WrapText = True
			End If
			
			
			' Setting Decimali makes the value numeric: CDbl converts valore, and it throws if the
			' text is not a number.
			If ArrStili(CShort(stile)).Decimali <> "" Then
				' This branch writes at Row as it stands after any merge step, without the
				' first-row adjustment used for text.
				oWbk.Sheets(foglio_Renamed).Cells(Row, colonna) = CDbl(valore)
			Else
				If unione <> 0 Then
                    ' This turns the last row back into the first row of the merge. For example,
                    ' Row 12 with unione 3 writes to row 12 - 3 + 1 = 10.
                    oWbk.Sheets(foglio_Renamed).Cells((Row - unione) + 1, colonna) = valore
				Else
                    oWbk.Sheets(foglio_Renamed).Cells(Row, colonna) = valore
                End If
			End If
		Else
			' With no style, only the value is written, at the current Row.
			oWbk.Sheets(foglio_Renamed).Cells(Row, colonna) = valore
		End If
        ' Reads the current height of row Row and assigns the same number back. After a multi-row
        ' merge, Row is the block's last row.
        Altezzariga = oWbk.Sheets(foglio_Renamed).Rows(Row).RowHeight
        oWbk.Sheets(foglio_Renamed).Rows(Row).RowHeight = Altezzariga
	End Sub
End Class
