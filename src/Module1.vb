' Declares the Win32 calls the program uses and holds small shared helpers: reading an INI value,
' taking a file name from a path, bringing OpenOffice windows to the front, and filling a byte
' lookup table. EnumWindowProc has the shape EnumWindows calls back with for each top-level
' window. It hands each window whose title contains OPENOFFICE to PortaInPrimoPiano. f_winpc and
' f_standard are public, so any code can read them. f_winpc holds only zeros until CARATTERI_WINPC
' has run.
Option Strict Off
Option Explicit On


Module Module1
	
	''' <summary>
	''' Blocks the calling thread for the given milliseconds; on the form's thread nothing repaints
	''' until it returns.
	''' </summary>
	Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Short, ByVal lParam As Integer) As Integer
    Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As Integer, ByVal lParam As Integer) As Integer
    Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
	
	
	
	''' <summary>
	''' Sizes the title buffer in EnumWindowProc.
	''' </summary>
	Public Const MAX_PATH As Short = 260
	
	''' <summary>
	''' Standard Win32 values for ShowWindow, window messages and SetWindowPos.
	''' </summary>
	Public Const SW_HIDE As Short = 0
	Public Const SW_SHOW As Short = 5
	Public Const SW_MAXIMIZE As Short = 3
	Public Const SW_MINIMIZE As Short = 6
	Public Const SW_NORMAL As Short = 1
	Public Const SW_RESTORE As Short = 9
	
	Public Const WM_CLOSE As Short = &H10s
	Public Const WM_SYSCOMMAND As Short = &H112s
	Public Const SC_MAXIMIZE As Integer = &HF030
    Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
	
	
	Public Const HWND_TOP As Short = 0
	Public Const SWP_SHOWWINDOW As Short = &H40s
	

	
	''' <summary>
	''' Returns the part of Nome after its last / or \, with or without the last four characters.
	''' For example, "C:\dati\prova.txt" gives "prova.txt", or "prova" when ESTENSIONE is False. A
	''' path with no separator is returned whole.
	''' </summary>
	Function TrovaNome(ByRef Nome As String, ByRef ESTENSIONE As Boolean) As String
		
		Dim car As String
		Dim i As Short
		Dim r As String
		
		For i = Len(Nome) To 1 Step -1
			car = Mid(Nome, i, 1)
			If car = "/" Or car = "\" Then
				' Setting i to 0 makes Next step to -1 and leave the loop, so characters before
				' the separator are never added.
				i = 0
			Else
				r = car & r
			End If
		Next i
		
		If ESTENSIONE Then
			TrovaNome = r
		Else
			' Exactly four characters are cut, which fits a dot and a three-letter extension. A
			' name shorter than four characters makes Left throw.
			TrovaNome = Left(r, Len(r) - 4)
		End If
		
	End Function
	
	
	
	
	''' <summary>
	''' Returns the value of Key in section Sez of the INI file File. A missing key yields the
	''' default "", so the result is empty.
	''' </summary>
	Public Function Leggi(ByRef Sez As String, ByRef Key As String, ByRef File As String) As String
		
		'LEGGI DA FILE LEGGI()-----------------------------------------------------
		' Read PrivateProfileString and return the result
		Dim ris4 As Short
		
		
		Dim sBuffer As String
		sBuffer = New String(Chr(0), 255)
		' The return value counts the characters copied, without the closing null, so Left keeps
		' just the value. With nSize 255, at most 254 characters come back.
		ris4 = GetPrivateProfileString(Sez, Key, "", sBuffer, 255, File)
		Leggi = Left(sBuffer, ris4)
		
	End Function
	
	
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
	
    ''' <summary>
    ''' Each table has 256 entries, indexes 0 to 255.
    ''' </summary>
    Public f_winpc(255) As Byte
    Public f_standard(255) As Byte

    ''' <summary>
    ''' Reads each window's title into a space-filled buffer of MAX_PATH characters. Any window
    ''' whose upper-cased title contains OPENOFFICE anywhere is passed to PortaInPrimoPiano.
    ''' Returning 1 keeps EnumWindows going, so every matching window is handled, not just the
    ''' first.
    ''' </summary>
    Public Function EnumWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Integer
        'usato per massimizzare il programma sia in primo piano
        Dim sTitle As String


        sTitle = Space(MAX_PATH)

        GetWindowText(hwnd, sTitle, MAX_PATH)

        If InStr(1, UCase(sTitle), "OPENOFFICE") Then
            PortaInPrimoPiano(hwnd)
        End If

        EnumWindowProc = 1
    End Function

    ''' <summary>
    ''' PostMessage only queues the maximize and returns at once. SetWindowPos then runs straight
    ''' away, placing the window at 0,0 at the top of the z-order and showing it.
    ''' </summary>
    Public Sub PortaInPrimoPiano(ByRef hwnd As Object)
        PostMessage(hwnd, WM_SYSCOMMAND, SC_MAXIMIZE, 0&)
        ' cx and cy are the screen size in pixels, as SetWindowPos takes them.
        SetWindowPos(hwnd, HWND_TOP, 0&, 0&, _
        Screen.PrimaryScreen.Bounds.Width, _
        Screen.PrimaryScreen.Bounds.Height, _
        SWP_SHOWWINDOW)

    End Sub

    ''' <summary>
    ''' Fills f_winpc from index 128 to 255. Indexes 0 to 127 are never written here and keep the
    ''' array's initial 0.
    ''' </summary>
    Sub CARATTERI_WINPC()
        'lettere accentate
        Dim i As Object

        For i = 128 To 255
            f_winpc(i) = i
        Next i
        ' Every index from 128 to 255 is assigned again below, so none keeps the loop's value.
        ' Many, such as 158, 168, 173 and most from 219 up, become 0.
        f_winpc(128) = 199
        f_winpc(129) = 252
        f_winpc(130) = 233
        f_winpc(131) = 226
        f_winpc(132) = 228
        f_winpc(133) = 224
        f_winpc(134) = 229
        f_winpc(135) = 231
        f_winpc(136) = 234
        f_winpc(137) = 235
        f_winpc(138) = 232
        f_winpc(139) = 239
        f_winpc(140) = 238
        f_winpc(141) = 236
        f_winpc(142) = 196
        f_winpc(143) = 197
        f_winpc(144) = 201
        f_winpc(145) = 230
        f_winpc(146) = 198
        f_winpc(147) = 244
        f_winpc(148) = 246
        f_winpc(149) = 242
        f_winpc(150) = 251
        f_winpc(151) = 249
        f_winpc(152) = 255
        f_winpc(153) = 214
        f_winpc(154) = 220
        f_winpc(155) = 128
        f_winpc(156) = 163
        f_winpc(157) = 165
        f_winpc(158) = 0
        f_winpc(159) = 131
        f_winpc(160) = 225
        f_winpc(161) = 237
        f_winpc(162) = 243
        f_winpc(163) = 250
        f_winpc(164) = 241
        f_winpc(165) = 209
        f_winpc(166) = 170
        f_winpc(167) = 176
        f_winpc(168) = 0
        f_winpc(169) = 0
        f_winpc(170) = 172
        f_winpc(171) = 189
        f_winpc(172) = 188
        f_winpc(173) = 0
        f_winpc(174) = 171
        f_winpc(175) = 187

        f_winpc(176) = 32
        f_winpc(177) = 32
        f_winpc(178) = 32
        f_winpc(179) = 124 '|
        f_winpc(180) = 124
        f_winpc(181) = 124
        f_winpc(182) = 124
        f_winpc(183) = 151
        f_winpc(184) = 61
        f_winpc(185) = 124
        f_winpc(186) = 124
        f_winpc(187) = 61
        f_winpc(188) = 61
        f_winpc(189) = 151
        f_winpc(190) = 61
        f_winpc(191) = 151

        f_winpc(192) = 152
        f_winpc(193) = 43
        f_winpc(194) = 43
        f_winpc(195) = 124
        f_winpc(196) = 151
        f_winpc(197) = 43
        f_winpc(198) = 124
        f_winpc(199) = 124
        f_winpc(200) = 61
        f_winpc(201) = 61
        f_winpc(202) = 61
        f_winpc(203) = 61
        f_winpc(204) = 124
        f_winpc(205) = 61
        f_winpc(206) = 61
        f_winpc(207) = 61

        f_winpc(208) = 43
        f_winpc(209) = 61
        f_winpc(210) = 43
        f_winpc(211) = 151
        f_winpc(212) = 61
        f_winpc(213) = 61
        f_winpc(214) = 151
        f_winpc(215) = 43
        f_winpc(216) = 61
        f_winpc(217) = 151
        f_winpc(218) = 151
        f_winpc(219) = 0
        f_winpc(220) = 0
        f_winpc(221) = 0
        f_winpc(222) = 0
        f_winpc(223) = 0

        f_winpc(224) = 0
        f_winpc(225) = 223
        f_winpc(226) = 0
        f_winpc(227) = 182
        f_winpc(228) = 0
        f_winpc(229) = 0
        f_winpc(230) = 0
        f_winpc(231) = 0
        f_winpc(232) = 0
        f_winpc(233) = 0
        f_winpc(234) = 0
        f_winpc(235) = 0
        f_winpc(236) = 0
        f_winpc(237) = 0
        f_winpc(238) = 0
        f_winpc(239) = 0

        f_winpc(240) = 0
        f_winpc(241) = 177
        f_winpc(242) = 0
        f_winpc(243) = 0
        f_winpc(244) = 0
        f_winpc(245) = 0
        f_winpc(246) = 0
        f_winpc(247) = 0
        f_winpc(248) = 186
        f_winpc(249) = 149
        f_winpc(250) = 183
        f_winpc(251) = 187
        f_winpc(252) = 0
        f_winpc(253) = 178
        f_winpc(254) = 0
        f_winpc(255) = 0

    End Sub
	
End Module
