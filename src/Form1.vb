Imports Microsoft.Office.Core
Partial Friend Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Builds and saves the workbook from nomefile in one pass, with no return value.
    ''' FlagControllaSERKEY turns on extra highlighting of the rows for which ControllaRiga reports
    ''' "SERKEY". The arrays are indexed by 1-based sheet column, and index 0 is left unused.
    ''' </summary>
    Private Sub WorkNormally(ByVal FlagControllaSERKEY As Boolean)
        Dim jj As Single
        ' Excel XlColumnDataType for each column, taken from the first letter of each code in the
        ' first line: text, general or DMY date.
        Dim vettoriderivati(999)
        ' Number of decimals for each general-format column, from 0 to 7. It is read only when the
        ' matching vettoriderivati entry is xlGeneralFormat.
        Dim vettoriester(999)
        ' Character position in the code line where each column's code begins. It is filled while
        ' parsing but not read later in this method.
        Dim vettotiprif(999)
        Dim Id_Serial As Object
        Dim I As Object
        Dim N As Single
        Dim FileExport As Object
        Dim NomeSorgInt2 As String
        Dim letto As Boolean
        Dim k As Object
        Dim Riga As Object
        Dim Risposta As Object
        Dim linea As Object
        Dim colonna As Single
        Dim N2 As Short
        Dim y() As String
        ' Any runtime error from here on jumps to TrattaErrore. Resume there re-runs the statement
        ' that failed, which matters for error 70.
        On Error GoTo TrattaErrore
        ' Creating Excel can raise error 429 if Excel is not installed. The handler catches that
        ' case and routes it to OpenOffice.
        oggexcel = New Microsoft.Office.Interop.Excel.ApplicationClass
        ' Picks the format strings below. With language id 1040 they are set through
        ' NumberFormatLocal, in Italian notation: "." for thousands, "," for decimals and
        ' "gg/mm/aaaa" for dates. Otherwise NumberFormat takes the "#,##0.00" and "dd/mm/yyyy" forms.
        ExcelLanguageId = oggexcel.LanguageSettings.LanguageID(MsoAppLanguageID.msoLanguageIDInstall)
        ' Each new workbook then has a single sheet, so ActiveSheet is the one sheet that OpenText
        ' loads the data into.
        oggexcel.SheetsInNewWorkbook = 1
        ' letto stays True unless a "Z" code is found. It decides whether the last typed column is
        ' trimmed near the end.
        letto = True
        ' Every column defaults to text. Columns with no code, or whose code letter matches no
        ' case, are therefore imported as text.
        For I = 1 To 999
            vettoriderivati(I) = Microsoft.Office.Interop.Excel.XlColumnDataType.xlTextFormat
        Next
        k = 0

        ' Temporary output file next to the source, for example "exp.txt" becomes "exp.txt.tmp".
        NomeSorgInt2 = nomefile & ".tmp"
        ' The number returned here is reused for both later reading passes over the rewritten
        ' file.
        FileExport = FreeFile()
        ' Runs before the conversion loop, which looks up f_winpc for each character above code
        ' 127.
        CARATTERI_WINPC()

        ' Apertura dei file
        FileOpen(1, nomefile, OpenMode.Input)
        FileOpen(2, NomeSorgInt2, OpenMode.Output)
        ' Copies every line to the temp file. Each character above 127 is replaced in place
        ' through f_winpc, so the line length never changes.
        While Not EOF(1)
            linea = LineInput(1)
            For I = 1 To Len(linea)
                If Asc(Mid(linea, I, 1)) > 127 Then
                    Mid(linea, I, 1) = Chr(f_winpc(Asc(Mid(linea, I, 1))))
                End If
            Next I
            PrintLine(2, linea)
        End While
        FileClose(1)
        FileClose(2)


        ' The Dir check stops Kill from raising an error when the original is already gone. The
        ' rename then puts the converted copy under the original name.
        If Dir(nomefile) <> "" Then Kill(nomefile)
        Rename(NomeSorgInt2, nomefile)
        '--------------------------------------------*
        'apro le connessioni del file sorg
        '--------------------------------------------*
        FileOpen(FileExport, nomefile, OpenMode.Input)
        ' First pass: jj counts only non-empty lines. It becomes the total shown in the progress
        ' label.
        While Not EOF(1)
            linea = LineInput(FileExport)
            If linea <> "" Then jj = jj + 1
        End While
        FileClose(1)
        ' N2 counts how many of the first two lines were read. Those lines are the code line and
        ' the header line, so it is 2 for any file with at least two lines.
        N2 = 0
        FileOpen(FileExport, nomefile, OpenMode.Input)
        ' Second pass: k counts every line, empty or not, and N counts only the non-empty ones.
        While Not EOF(1)
            linea = LineInput(FileExport)
            If linea <> "" Then N = N + 1
            k = k + 1
            ' Only the first two lines are parsed. Later lines are data, which Excel reads itself
            ' through OpenText.
            Select Case k
                Case 1
                    N2 = N2 + 1
                    Id_Serial = ""
                    colonna = 0
                    vettotiprif(1) = 1
                    ' Collects characters into Id_Serial until a tab. Each tab closes one code and
                    ' advances colonna, so a code with no tab after it is never processed. Example
                    ' "A<tab>9<tab>D<tab>Z<tab>": column 1 is text, column 2 general with 2
                    ' decimals, column 3 a date, then Z stops parsing and colonna ends at 3.
                    For I = 1 To Len(linea)
                        If Mid(linea, I, 1) <> vbTab Then
                            Id_Serial = Id_Serial + Mid(linea, I, 1)
                        Else
                            colonna = colonna + 1

                            ' Only the first character of each code is tested. For example "3xyz"
                            ' is read as general with 3 decimals.
                            Select Case Mid(Id_Serial, 1, 1)
                                Case "A"
                                    vettoriderivati(colonna) = Microsoft.Office.Interop.Excel.XlColumnDataType.xlTextFormat
                                Case "9" '  il valore decremmentato della ascii del carattere all interno della collection
                                    ' la parte dopo la virgola viene utilizzata per individuare i decimali da utilizzare per
                                    ' formattare le colonne in excel.
                                    vettoriderivati(colonna) = Microsoft.Office.Interop.Excel.XlColumnDataType.xlGeneralFormat
                                    vettoriester(colonna) = 2
                                Case "0", "1", "2", "3", "4", "5", "6", "7"
                                    vettoriderivati(colonna) = Microsoft.Office.Interop.Excel.XlColumnDataType.xlGeneralFormat
                                    ' The digit itself is the decimal count, so "0" gives integers
                                    ' and "7" gives the fixed two-decimal case handled later.
                                    vettoriester(colonna) = Val(Mid(Id_Serial, 1, 1))
                                Case "D"
                                    vettoriderivati(colonna) = Microsoft.Office.Interop.Excel.XlColumnDataType.xlDMYFormat
                                ' Z marks the end of the typed columns. colonna is stepped back so
                                ' it does not count the Z itself. Exit For skips the rest of the
                                ' line, including the start position for the next column.
                                Case "Z"
                                    colonna = colonna - 1
                                    letto = False
                                    Exit For
                            End Select
                            'le colonne partono da 0, quindi e sufficiente
                            ' incrementare la colonna che separa le varie informazioni
                            'per comprendere quando comincia la nuova informazione.
                            ' devo pero incrementare l indice delle colonne che pero parte da 0 e non da 1
                            vettotiprif(colonna + 1) = I + 1
                            ' Starts collecting the next code after the tab.
                            Id_Serial = ""
                        End If
                    Next I
                Case 2
                    ' The second line holds the column titles. Split gives a zero-based array that
                    ' is used later to write the header row.
                    N2 = N2 + 1
                    y = Split(linea, vbTab)
            End Select
            ' The label appears from the first data line on. Both counts subtract the two leading
            ' lines, for example "Record N: 5 di 100".
            If k > 2 Then SetLblContatoreText("Elaborazione in corso...  Record N: " & N - N2 & "  di  " & jj - N2)
            ' Lets the form repaint and handle input during long reads.
            Application.DoEvents()
        End While
        ' k becomes the last sheet row: total lines minus the two leading lines, plus one for the
        ' header row. For example 12 lines gives 12 - 2 + 1 = 11, which is the header in row 1 and
        ' 10 data rows in rows 2 to 11.
        k = k - N2 + 1
        FileClose(FileExport)
        ' k = 1 means the file had no lines after the code and header lines. The message is shown
        ' and End stops the application before Excel opens anything.
        If k = 1 Then
            MsgBox("Non ci sono record, l'esportazione verrà chiusa.")
            End
        End If
        ' Opens the rewritten file as tab-delimited text starting at row N2, which is 2, so the
        ' code line is skipped and the header line becomes row 1. Double quotes are the text
        ' qualifier. The FieldInfo array pairs column numbers 1 to 310 with their vettoriderivati
        ' types, and columns past 310 get Excel's default parsing.
        oggexcel.Workbooks.OpenText(nomefile, Microsoft.Office.Interop.Excel.XlPlatform.xlWindows, N2, Microsoft.Office.Interop.Excel.XlTextParsingType.xlDelimited, Microsoft.Office.Interop.Excel.XlTextQualifier.xlTextQualifierDoubleQuote, False, True, False, False, False, False, , New Object() {
            New Object() {1, vettoriderivati(1)}, New Object() {2, vettoriderivati(2)}, New Object() {3, vettoriderivati(3)}, New Object() {4, vettoriderivati(4)},
            New Object() {5, vettoriderivati(5)}, New Object() {6, vettoriderivati(6)}, New Object() {7, vettoriderivati(7)}, New Object() {8, vettoriderivati(8)},
            New Object() {9, vettoriderivati(9)}, New Object() {10, vettoriderivati(10)}, New Object() {11, vettoriderivati(11)}, New Object() {12, vettoriderivati(12)},
            New Object() {13, vettoriderivati(13)}, New Object() {14, vettoriderivati(14)}, New Object() {15, vettoriderivati(15)}, New Object() {16, vettoriderivati(16)},
            New Object() {17, vettoriderivati(17)}, New Object() {18, vettoriderivati(18)}, New Object() {19, vettoriderivati(19)}, New Object() {20, vettoriderivati(20)},
            New Object() {21, vettoriderivati(21)}, New Object() {22, vettoriderivati(22)}, New Object() {23, vettoriderivati(23)}, New Object() {24, vettoriderivati(24)},
            New Object() {25, vettoriderivati(25)}, New Object() {26, vettoriderivati(26)}, New Object() {27, vettoriderivati(27)}, New Object() {28, vettoriderivati(28)},
            New Object() {29, vettoriderivati(29)}, New Object() {30, vettoriderivati(30)}, New Object() {31, vettoriderivati(31)}, New Object() {32, vettoriderivati(32)},
            New Object() {33, vettoriderivati(33)}, New Object() {34, vettoriderivati(34)}, New Object() {35, vettoriderivati(35)}, New Object() {36, vettoriderivati(36)},
            New Object() {37, vettoriderivati(37)}, New Object() {38, vettoriderivati(38)}, New Object() {39, vettoriderivati(39)}, New Object() {40, vettoriderivati(40)},
            New Object() {41, vettoriderivati(41)}, New Object() {42, vettoriderivati(42)}, New Object() {43, vettoriderivati(43)}, New Object() {44, vettoriderivati(44)},
            New Object() {45, vettoriderivati(45)}, New Object() {46, vettoriderivati(46)}, New Object() {47, vettoriderivati(47)}, New Object() {48, vettoriderivati(48)},
            New Object() {49, vettoriderivati(49)}, New Object() {50, vettoriderivati(50)}, New Object() {51, vettoriderivati(51)}, New Object() {52, vettoriderivati(52)},
            New Object() {53, vettoriderivati(53)}, New Object() {54, vettoriderivati(54)}, New Object() {55, vettoriderivati(55)}, New Object() {56, vettoriderivati(56)},
            New Object() {57, vettoriderivati(57)}, New Object() {58, vettoriderivati(58)}, New Object() {59, vettoriderivati(59)}, New Object() {60, vettoriderivati(60)},
            New Object() {61, vettoriderivati(61)}, New Object() {62, vettoriderivati(62)}, New Object() {63, vettoriderivati(63)}, New Object() {64, vettoriderivati(64)},
            New Object() {65, vettoriderivati(65)}, New Object() {66, vettoriderivati(66)}, New Object() {67, vettoriderivati(67)}, New Object() {68, vettoriderivati(68)},
            New Object() {69, vettoriderivati(69)}, New Object() {70, vettoriderivati(70)}, New Object() {71, vettoriderivati(71)}, New Object() {72, vettoriderivati(72)},
            New Object() {73, vettoriderivati(73)}, New Object() {74, vettoriderivati(74)}, New Object() {75, vettoriderivati(75)}, New Object() {76, vettoriderivati(76)},
            New Object() {77, vettoriderivati(77)}, New Object() {78, vettoriderivati(78)}, New Object() {79, vettoriderivati(79)}, New Object() {80, vettoriderivati(80)},
            New Object() {81, vettoriderivati(81)}, New Object() {82, vettoriderivati(82)}, New Object() {83, vettoriderivati(83)}, New Object() {84, vettoriderivati(84)},
            New Object() {85, vettoriderivati(85)}, New Object() {86, vettoriderivati(86)}, New Object() {87, vettoriderivati(87)}, New Object() {88, vettoriderivati(88)},
            New Object() {89, vettoriderivati(89)}, New Object() {90, vettoriderivati(90)}, New Object() {91, vettoriderivati(91)}, New Object() {92, vettoriderivati(92)},
            New Object() {93, vettoriderivati(93)}, New Object() {94, vettoriderivati(94)}, New Object() {95, vettoriderivati(95)}, New Object() {96, vettoriderivati(96)},
            New Object() {97, vettoriderivati(97)}, New Object() {98, vettoriderivati(98)}, New Object() {99, vettoriderivati(99)}, New Object() {100, vettoriderivati(100)},
            New Object() {101, vettoriderivati(101)}, New Object() {102, vettoriderivati(102)}, New Object() {103, vettoriderivati(103)}, New Object() {104, vettoriderivati(104)},
            New Object() {105, vettoriderivati(105)}, New Object() {106, vettoriderivati(106)}, New Object() {107, vettoriderivati(107)}, New Object() {108, vettoriderivati(108)},
            New Object() {109, vettoriderivati(109)}, New Object() {110, vettoriderivati(110)}, New Object() {111, vettoriderivati(111)}, New Object() {112, vettoriderivati(112)},
            New Object() {113, vettoriderivati(113)}, New Object() {114, vettoriderivati(114)}, New Object() {115, vettoriderivati(115)}, New Object() {116, vettoriderivati(116)},
            New Object() {117, vettoriderivati(117)}, New Object() {118, vettoriderivati(118)}, New Object() {119, vettoriderivati(119)}, New Object() {120, vettoriderivati(120)},
            New Object() {121, vettoriderivati(121)}, New Object() {122, vettoriderivati(122)}, New Object() {123, vettoriderivati(123)}, New Object() {124, vettoriderivati(124)},
            New Object() {125, vettoriderivati(125)}, New Object() {126, vettoriderivati(126)}, New Object() {127, vettoriderivati(127)}, New Object() {128, vettoriderivati(128)},
            New Object() {129, vettoriderivati(129)}, New Object() {130, vettoriderivati(130)}, New Object() {131, vettoriderivati(131)}, New Object() {132, vettoriderivati(132)},
            New Object() {133, vettoriderivati(133)}, New Object() {134, vettoriderivati(134)}, New Object() {135, vettoriderivati(135)}, New Object() {136, vettoriderivati(136)},
            New Object() {137, vettoriderivati(137)}, New Object() {138, vettoriderivati(138)}, New Object() {139, vettoriderivati(139)}, New Object() {140, vettoriderivati(140)},
            New Object() {141, vettoriderivati(141)}, New Object() {142, vettoriderivati(142)}, New Object() {143, vettoriderivati(143)}, New Object() {144, vettoriderivati(144)},
            New Object() {145, vettoriderivati(145)}, New Object() {146, vettoriderivati(146)}, New Object() {147, vettoriderivati(147)}, New Object() {148, vettoriderivati(148)},
            New Object() {149, vettoriderivati(149)}, New Object() {150, vettoriderivati(150)}, New Object() {151, vettoriderivati(151)}, New Object() {152, vettoriderivati(152)},
            New Object() {153, vettoriderivati(153)}, New Object() {154, vettoriderivati(154)}, New Object() {155, vettoriderivati(155)}, New Object() {156, vettoriderivati(156)},
            New Object() {157, vettoriderivati(157)}, New Object() {158, vettoriderivati(158)}, New Object() {159, vettoriderivati(159)}, New Object() {160, vettoriderivati(160)},
            New Object() {161, vettoriderivati(161)}, New Object() {162, vettoriderivati(162)}, New Object() {163, vettoriderivati(163)}, New Object() {164, vettoriderivati(164)},
            New Object() {165, vettoriderivati(165)}, New Object() {166, vettoriderivati(166)}, New Object() {167, vettoriderivati(167)}, New Object() {168, vettoriderivati(168)},
            New Object() {169, vettoriderivati(169)}, New Object() {170, vettoriderivati(170)}, New Object() {171, vettoriderivati(171)}, New Object() {172, vettoriderivati(172)},
            New Object() {173, vettoriderivati(173)}, New Object() {174, vettoriderivati(174)}, New Object() {175, vettoriderivati(175)}, New Object() {176, vettoriderivati(176)},
            New Object() {177, vettoriderivati(177)}, New Object() {178, vettoriderivati(178)}, New Object() {179, vettoriderivati(179)}, New Object() {180, vettoriderivati(180)},
            New Object() {181, vettoriderivati(181)}, New Object() {182, vettoriderivati(182)}, New Object() {183, vettoriderivati(183)}, New Object() {184, vettoriderivati(184)},
            New Object() {185, vettoriderivati(185)}, New Object() {186, vettoriderivati(186)}, New Object() {187, vettoriderivati(187)}, New Object() {188, vettoriderivati(188)},
            New Object() {189, vettoriderivati(189)}, New Object() {190, vettoriderivati(190)}, New Object() {191, vettoriderivati(191)}, New Object() {192, vettoriderivati(192)},
            New Object() {193, vettoriderivati(193)}, New Object() {194, vettoriderivati(194)}, New Object() {195, vettoriderivati(195)}, New Object() {196, vettoriderivati(196)},
            New Object() {197, vettoriderivati(197)}, New Object() {198, vettoriderivati(198)}, New Object() {199, vettoriderivati(199)}, New Object() {200, vettoriderivati(200)},
            New Object() {201, vettoriderivati(201)}, New Object() {202, vettoriderivati(202)}, New Object() {203, vettoriderivati(203)}, New Object() {204, vettoriderivati(204)},
            New Object() {205, vettoriderivati(205)}, New Object() {206, vettoriderivati(206)}, New Object() {207, vettoriderivati(207)}, New Object() {208, vettoriderivati(208)},
            New Object() {209, vettoriderivati(209)}, New Object() {210, vettoriderivati(210)}, New Object() {211, vettoriderivati(211)}, New Object() {212, vettoriderivati(212)},
            New Object() {213, vettoriderivati(213)}, New Object() {214, vettoriderivati(214)}, New Object() {215, vettoriderivati(215)}, New Object() {216, vettoriderivati(216)},
            New Object() {217, vettoriderivati(217)}, New Object() {218, vettoriderivati(218)}, New Object() {219, vettoriderivati(219)}, New Object() {220, vettoriderivati(220)},
            New Object() {221, vettoriderivati(221)}, New Object() {222, vettoriderivati(222)}, New Object() {223, vettoriderivati(223)}, New Object() {224, vettoriderivati(224)},
            New Object() {225, vettoriderivati(225)}, New Object() {226, vettoriderivati(226)}, New Object() {227, vettoriderivati(227)}, New Object() {228, vettoriderivati(228)},
            New Object() {229, vettoriderivati(229)}, New Object() {230, vettoriderivati(230)}, New Object() {231, vettoriderivati(231)}, New Object() {232, vettoriderivati(232)},
            New Object() {233, vettoriderivati(233)}, New Object() {234, vettoriderivati(234)}, New Object() {235, vettoriderivati(235)}, New Object() {236, vettoriderivati(236)},
            New Object() {237, vettoriderivati(237)}, New Object() {238, vettoriderivati(238)}, New Object() {239, vettoriderivati(239)}, New Object() {240, vettoriderivati(240)},
            New Object() {241, vettoriderivati(241)}, New Object() {242, vettoriderivati(242)}, New Object() {243, vettoriderivati(243)}, New Object() {244, vettoriderivati(244)},
            New Object() {245, vettoriderivati(245)}, New Object() {246, vettoriderivati(246)}, New Object() {247, vettoriderivati(247)}, New Object() {248, vettoriderivati(248)},
            New Object() {249, vettoriderivati(249)}, New Object() {250, vettoriderivati(250)}, New Object() {251, vettoriderivati(251)}, New Object() {252, vettoriderivati(252)},
            New Object() {253, vettoriderivati(253)}, New Object() {254, vettoriderivati(254)}, New Object() {255, vettoriderivati(255)}, New Object() {256, vettoriderivati(256)},
            New Object() {257, vettoriderivati(257)}, New Object() {258, vettoriderivati(258)}, New Object() {259, vettoriderivati(259)}, New Object() {260, vettoriderivati(260)},
            New Object() {261, vettoriderivati(261)}, New Object() {262, vettoriderivati(262)}, New Object() {263, vettoriderivati(263)}, New Object() {264, vettoriderivati(264)},
            New Object() {265, vettoriderivati(265)}, New Object() {266, vettoriderivati(266)}, New Object() {267, vettoriderivati(267)}, New Object() {268, vettoriderivati(268)},
            New Object() {269, vettoriderivati(269)}, New Object() {270, vettoriderivati(270)}, New Object() {271, vettoriderivati(271)}, New Object() {272, vettoriderivati(272)},
            New Object() {273, vettoriderivati(273)}, New Object() {274, vettoriderivati(274)}, New Object() {275, vettoriderivati(275)}, New Object() {276, vettoriderivati(276)},
            New Object() {277, vettoriderivati(277)}, New Object() {278, vettoriderivati(278)}, New Object() {279, vettoriderivati(279)}, New Object() {280, vettoriderivati(280)},
            New Object() {281, vettoriderivati(281)}, New Object() {282, vettoriderivati(282)}, New Object() {283, vettoriderivati(283)}, New Object() {284, vettoriderivati(284)},
            New Object() {285, vettoriderivati(285)}, New Object() {286, vettoriderivati(286)}, New Object() {287, vettoriderivati(287)}, New Object() {288, vettoriderivati(288)},
            New Object() {289, vettoriderivati(289)}, New Object() {290, vettoriderivati(290)}, New Object() {291, vettoriderivati(291)}, New Object() {292, vettoriderivati(292)},
            New Object() {293, vettoriderivati(293)}, New Object() {294, vettoriderivati(294)}, New Object() {295, vettoriderivati(295)}, New Object() {296, vettoriderivati(296)},
            New Object() {297, vettoriderivati(297)}, New Object() {298, vettoriderivati(298)}, New Object() {299, vettoriderivati(299)}, New Object() {300, vettoriderivati(300)},
            New Object() {301, vettoriderivati(301)}, New Object() {302, vettoriderivati(302)}, New Object() {303, vettoriderivati(303)}, New Object() {304, vettoriderivati(304)},
            New Object() {305, vettoriderivati(305)}, New Object() {306, vettoriderivati(306)}, New Object() {307, vettoriderivati(307)}, New Object() {308, vettoriderivati(308)},
            New Object() {309, vettoriderivati(309)}, New Object() {310, vettoriderivati(310)}})
        ' Renames the single imported sheet.
        oggexcel.ActiveSheet.Name = "AVES"
        ' For a header line with n tab-separated fields, UBound(y) is n - 1. Columns 1 to n - 1
        ' receive y(0) to y(n - 2). If the header line ends with a tab, the empty last element is
        ' the one left out.
        For I = 1 To UBound(y, 1)
            ' Styles the header cell with colour index 3 as background and index 2 for the font.
            ' "Grassetto" is the bold style name used by an Italian Excel.
            oggexcel.ActiveSheet.Cells(1, I).Interior.ColorIndex = 3 'rosso chiaro
            oggexcel.ActiveSheet.Cells(1, I).Font.FontStyle = "Grassetto"
            oggexcel.ActiveSheet.Cells(1, I).Font.ColorIndex = 2 'Bianco
            ' Text format before writing, so a header that looks like a number or date is kept as
            ' typed.
            oggexcel.ActiveSheet.Cells(1, I).NumberFormat = "@"
            oggexcel.ActiveSheet.Cells(1, I).Value = y(I - 1)
            ' Applies a display format to data rows 2 to k of column I, chosen by the column's
            ' type. Text columns get no extra format here.
            Select Case vettoriderivati(I)
                ' Headers of numeric columns are right-aligned to sit over their numbers.
                Case Microsoft.Office.Interop.Excel.XlColumnDataType.xlGeneralFormat 'database C o N o 9 ispasscii e prendo solo il numero di parte decimale
                    oggexcel.ActiveSheet.Cells(1, I).HorizontalAlignment = Microsoft.Office.Interop.Excel.Constants.xlRight
                    ' The decimal count picks the format. For example count 3 gives "#,##0.000",
                    ' or "#.##0,000" through NumberFormatLocal on an Italian install, so 1234.5
                    ' shows as 1,234.500 or 1.234,500.
                    Select Case vettoriester(I)
                        Case 0   ' segnatura ad interi senza parte decimale
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0"
                            End If
                        Case 1   'segnatura a un decimale
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,0"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.0"
                            End If
                        Case 2  'segnatura con due decimali
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,00"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.00"
                            End If
                        Case 3 'segnatura a 3 decimali
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,000"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.000"
                            End If
                        Case 4 '4 decimali
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,0000"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.0000"
                            End If
                        Case 5 '5 decimali
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,00000"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.00000"
                            End If
                        Case 6 ' 6 decimali
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "#.##0,000000"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "#,##0.000000"
                            End If
                        ' Case 7 drops the thousands separator and keeps a fixed two decimals:
                        ' "0.00", or "0,00" through NumberFormatLocal on an Italian install.
                        Case 7   'segnatura neutra a 2 decimali su impostazione server tedesco.
                            If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "0,00"
                            Else
                                oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "0.00"
                            End If
                    End Select
                ' Date columns were already parsed day-first by OpenText. Here they get a
                ' four-digit-year day/month display.
                Case Microsoft.Office.Interop.Excel.XlColumnDataType.xlDMYFormat
                    If ExcelLanguageId = MsoLanguageID.msoLanguageIDItalian Then
                        oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormatLocal = "gg/mm/aaaa"
                    Else
                        oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(2, I), ExcelGlobal_definst.Cells(k, I)).NumberFormat = "dd/mm/yyyy"
                    End If
            End Select
            ' Keeps the form responsive while up to 999 header columns are formatted.
            Application.DoEvents()
        Next I

        ' Each row from 1 to k, the header row included, is passed to ControllaRiga with the typed
        ' column count. Rows for which it returns True get the header styling across columns 1 to
        ' colonna.
        If FlagControllaSERKEY = True Then
            For Riga = 1 To k
                If (ControllaRiga(CShort(Riga), CShort(colonna), "int=SERKEY", "SERKEY")) = True Then
                    oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(Riga, 1), ExcelGlobal_definst.Cells(Riga, colonna)).Interior.ColorIndex = 3
                    oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(Riga, 1), ExcelGlobal_definst.Cells(Riga, colonna)).Font.FontStyle = "Grassetto"
                    oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(Riga, 1), ExcelGlobal_definst.Cells(Riga, colonna)).Font.ColorIndex = 2
                    ' Text format on the flagged row keeps its values from being shown with the
                    ' numeric formats set above.
                    oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(Riga, 1), ExcelGlobal_definst.Cells(Riga, colonna)).NumberFormat = "@"
                End If
            Next
        End If
        ' Runs only when no Z code was found. It then strips leading and trailing spaces from
        ' every row of the last typed column, that is the column equal to the number of tabs in
        ' the code line.
        If letto = True Then
            For I = 1 To k
                oggexcel.ActiveSheet.Cells(I, colonna).Value = Trim(oggexcel.ActiveSheet.Cells(I, colonna).Value)
                Application.DoEvents()
            Next
        End If
        ' Sizes columns 1 to colonna to their contents over the used rows 1 to k.
        oggexcel.ActiveSheet.Range(ExcelGlobal_definst.Cells(1, 1), ExcelGlobal_definst.Cells(k, colonna)).Columns.AutoFit()
        ' Swaps the last three characters for "xls", for example "exp.txt" becomes "exp.xls". This
        ' assumes a three-letter extension.
        nomefile = Mid(nomefile, 1, Len(nomefile) - 3) & "xls"
        'esegue il bloccoriga e la suddivisioen schermi
        With ExcelGlobal_definst.ActiveWindow
            ' Splitting after row 1 with no column split, then freezing, keeps the header row
            ' visible while scrolling.
            .SplitColumn = 0
            .SplitRow = 1
        End With
        ExcelGlobal_definst.ActiveWindow.FreezePanes = True
        ' Excel is shown before saving, so the user sees the result stay open after this process
        ' ends.
        oggexcel.Visible = True
        ' Saves in the classic binary workbook format with no passwords and without the read-only
        ' recommendation.
        ExcelGlobal_definst.ActiveWorkbook.SaveAs(nomefile, Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal, "", "", False, False, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange)

        End
' Reached only through On Error, because the End just above stops the process on success.
TrattaErrore:
        Select Case Err.Number
            ' Error 1004 comes from Excel's object model, and its own description is shown as is.
            Case 1004
                MsgBox(Err.Description)
            ' Error 62 is input read past end of file, reported as selected ranges holding no
            ' data.
            Case 62
                MsgBox("Non sono presenti dati negli intervalli selezionati.")
            ' Error 429 means the ActiveX object could not be created, that is Excel is not
            ' available. The same file is handed to OpenOffice instead.
            Case 429
                Err.Clear()
                OpenOffice(nomefile)
            ' Error 70 is permission denied, reported as another export still open. OK retries the
            ' failing statement through Resume, and Cancel falls through to cleanup and End.
            Case 70
                Risposta = MsgBox("Risulta aperta un'altra esportazione excel da Aves." & vbCrLf & "Chiudere Excel e premere 'Ok' per continuare,'Annulla' per interrompere l'esportazione corrente.", MsgBoxStyle.OkCancel)
                If Risposta = MsgBoxResult.Ok Then Resume
            ' Any other error is shown with its number and text before the application ends.
            Case Else
                MsgBox("ERRORE N° " & Err.Number & "  " & Err.Description)
        End Select
        ' Drops the reference to the Excel object, whether or not it was created, before End stops
        ' the process.
        If Not oggexcel Is Nothing Then
            oggexcel = Nothing    ' The variable is no longer needed.
        End If
        End
    End Sub
End Class
