' Runs a job off the form's thread and moves text between the program, the clipboard and
' OpenOffice Calc. Form1_Load reads the command line and starts listini or WorkNormally on an STA
' worker thread. SetExcelVisible, SetLblContatoreText and OpenOffice's Hide reach back to the form
' through Invoke. OpenOffice reads a text file, puts it on the clipboard, pastes it into a new
' Calc sheet with Ctrl+V and formats the header row. Timer1_Tick copies Text1's text onto the
' clipboard, and AttendiConfermaRicezioneFile polls the clipboard for a reply before deleting a
' file. OpenOffice and Timer1_Tick both end the process with End.
Option Strict Off
Option Explicit On


Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents Text1 As System.Windows.Forms.TextBox

	Private Sub Form1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs)
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
	End Sub
	''' <summary>
	''' Copies Text1's whole text through the clipboard. Select-all plus Ctrl+C copies it, and
	''' SelectedText reads it back. The clipboard is then cleared, and the same text is set again
	''' after a one-second pause. The DoEvents and Sleep calls give each clipboard change time to
	''' land before End stops the program.
	''' </summary>
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim CNTMias As Object
		' Disabled first, so a tick can run this handler only once, even while DoEvents pumps
		' further messages.
		Timer1.Enabled = False
		Application.DoEvents()
		
		Text1.SelectionStart = 0
		Text1.SelectionLength = Len(Text1.Text)
		Text1.Focus()
		' SendKeys goes to the focused control, so Focus must come first; DoEvents then lets the
		' text box process the keystroke.
		System.Windows.Forms.SendKeys.Send("^{c}")
		Application.DoEvents()
		CNTMias = Text1.SelectedText
		
		My.Computer.Clipboard.Clear()
		Sleep(1000)
		
		My.Computer.Clipboard.SetText(CNTMias)
		Application.DoEvents()
		Sleep(537)
		Application.DoEvents()
		End
	End Sub
	
	Sub AttendiConfermaRicezioneFile(ByRef timeout As Object, ByRef File As Object)
		On Error GoTo TrattaErrore
		Dim i As Object
		
		
		' An empty timeout means 120 tries, about two minutes with the one-second sleep.
		If timeout = "" Then timeout = 120
		
		
		' i starts as Nothing, which the late-bound comparison treats as 0.
		While i < timeout
			If My.Computer.Clipboard.GetText() = "@AVES=OK" Then
				
				If Dir(File) <> "" Then Kill(File)

				' Setting i to timeout ends the loop right after the first match.
				i = timeout
				
				
				
			Else
				
				Application.DoEvents()
				Sleep(1000)
				i = i + 1
				
			End If
			
			
			
		End While
		
		Exit Sub
TrattaErrore: 
		' Only error 521 resumes at the next statement. Any other error goes on to the caller.
		If Err.Number = 521 Then
			Resume Next
		End If
		Err.Raise(Err.Number, Err.Source, Err.Description)
		
	End Sub
	
	''' <summary>
	''' Called from the worker thread, so the form is hidden through Invoke.
	''' </summary>
	Sub OpenOffice(ByRef nomefile As Object)
		Dim objOOoServiceMgr As Object
		Dim objOOoServicedesktop As Object
		Dim objDoc As Object
		Dim args() As Object
		Dim testo As Object
		Dim sheet As Object
		Dim i As Object
		Dim riga As Object
		
		Me.Invoke(New MethodInvoker(AddressOf Me.Hide))
		FileOpen(1, nomefile, OpenMode.Input)
		' The first line is read here and never added to testo, so the pasted text starts with the
		' file's second line.
		If Not EOF(1) Then riga = LineInput(1)

        While Not EOF(1)
            riga = LineInput(1)
            testo = testo & riga & vbCrLf
            Application.DoEvents()
        End While
		FileClose()
		
		
		
		' The UNO service manager is created through COM and opens an empty Calc document in a new
		' window, which then has the focus for the paste.
		objOOoServiceMgr = CreateObject("com.sun.star.ServiceManager")
		objOOoServicedesktop = objOOoServiceMgr.createInstance("com.sun.star.frame.Desktop")
		objDoc = objOOoServicedesktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, args)
		sheet = objDoc.getSheets.getByIndex(0)
		
		Application.DoEvents()
		Sleep(100)
		
		My.Computer.Clipboard.Clear()
		My.Computer.Clipboard.SetText(testo)
		Application.DoEvents()
		Sleep(100)
		sheet.getCellByPosition(0, 0).Setformula("")
		' The header cells are read only once the paste has had time to fill them.
		System.Windows.Forms.SendKeys.SendWait("^v")
		Sleep(1000)
		
		i = 0
		' Walks row 0 rightward from column A and stops at the first blank cell, so a gap in the
		' header ends the formatting. 255 * 65536 = 16711680, which is red only in Calc's 0xRRGGBB
		' colour value. Each font is made one step larger than its current height.
		While Trim(sheet.getCellByPosition(i, 0).String) <> ""
			sheet.getCellByPosition(i, 0).CellBackColor = 255 * 65536
			sheet.getCellByPosition(i, 0).CharHeight = sheet.getCellByPosition(i, 0).CharHeight + 1
			sheet.getCellByPosition(i, 0).CharWeight = 200
			Application.DoEvents()

			i = i + 1
			

		End While
		
		End
	End Sub
	
	''' <summary>
	''' Both delegates match their methods' signatures, so Invoke can rerun those methods on the
	''' form's thread.
	''' </summary>
	Public Delegate Sub SetExcelVisibleInvoker(ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer)
	Public Delegate Sub SetLblContatoreTextInvoker(ByVal TextToDisplay As String)

	' Opens lpFile with the shell's verb lpOperation, on the form's thread. Mono's shell never hands a
	' document to xdg-open, so there xdg-open is started itself.
	Public Sub SetExcelVisible(ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer)
		If Me.InvokeRequired Then
			Me.Invoke(New SetExcelVisibleInvoker(AddressOf SetExcelVisible), lpOperation, lpFile, lpParameters, lpDirectory, nShowCmd)
		ElseIf Environment.OSVersion.Platform = PlatformID.Unix Then
			' The quotes keep a path with spaces as one argument.
			Process.Start("xdg-open", """" & lpFile & """")
		Else
			' Verb only takes effect when UseShellExecute is True.
			Process.Start(New ProcessStartInfo(lpFile) With {.UseShellExecute = True, .Verb = lpOperation})
		End If
	End Sub

	''' <summary>
	''' Reruns itself on the label's thread when called from the worker.
	''' </summary>
	Public Sub SetLblContatoreText(ByVal TextToDisplay As String)
		If lblContatore.InvokeRequired Then
			lblContatore.Invoke(New SetLblContatoreTextInvoker(AddressOf SetLblContatoreText), TextToDisplay)
		Else
			lblContatore.Text = TextToDisplay
		End If
	End Sub

	' Command line: <file> [SERKEY|LISTINI]. The job runs off the form's thread, in an STA thread
	' since it uses the clipboard, and ends the program itself.
	Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim argomenti() As String = Environment.GetCommandLineArgs()
		' A missing option becomes "" and leads to WorkNormally(False); both option names match
		' case-sensitively.
		Dim opzione As String = If(argomenti.Length > 2, argomenti(2), "")
		Dim lavoro As System.Threading.Thread
		' argomenti(0) is the program path, so a run without a file argument throws here.
		nomefile = argomenti(1)
		If opzione = "LISTINI" Then
			' nomefile is a field, so the lambda reads its value when the thread runs.
			lavoro = New System.Threading.Thread(Sub() listini(nomefile))
		Else
			lavoro = New System.Threading.Thread(Sub() WorkNormally(opzione = "SERKEY"))
		End If
		' The apartment state must be set before Start.
		lavoro.SetApartmentState(System.Threading.ApartmentState.STA)
		lavoro.Start()
	End Sub
	
	''' <summary>
	''' Every field of both structures is a String, so widths and margins are held as text.
	''' </summary>
	Private Structure foglio
		Dim Nome As String
		Dim Orientamento As String
		Dim LarghezzaColonne As String '60;50;40
		' margini importati assoluti
		
		Dim MarginTop As String
		Dim MarginDown As String
		Dim MarginLeft As String
		Dim MarginRight As String
		Dim HeaderMargin As String
		Dim FooterMargin As String
		Dim OrizAlign As String
	End Structure
	
	Private Structure style
		Dim UnioneCelle As String
		Dim AllineamentoOriz As String
		Dim AllineamentoVert As String
		Dim ControlloTesto As String
		Dim BackgroundColor As String
		Dim Font As String
		Dim Grassetto As String
		Dim Sottolineato As String
		Dim Corsivo As String
		Dim Color As String
		Dim FontSize As String
		Dim Border As String
		Dim BorderLeft As String
		Dim BorderRight As String
		Dim BorderTop As String
		Dim BorderDown As String
		Dim RowSize As String
		Dim Tipo As String
		Dim Valuta As String
		Dim Decimali As String
		Dim TestoCapo As String
		Dim MarginTop As String
		Dim MarginDown As String
		Dim MarginLeft As String
		Dim MarginRight As String
		Dim HeaderMargin As String
		Dim FooterMargin As String
		Dim OrizAlign As String
	End Structure
	
End Class
