' Turns raw screen text and key codes into text prepared for speech, using per-speaker language
' data from a "language settings" folder that is loaded when the COM object is created. The
' constructor first resolves every data file path. Only if the status code allows does it load
' number words, keyboard tables, prefilters, letter groups, pronunciation rules, the dictionary,
' symbols and direct replacements into private arrays that later calls read. ReciSve and
' ReciSveZaFajl gather incoming chunks in one shared buffer and cut it at sentence breaks. Each
' cut piece then runs through a fixed pipeline: prefilter, character classification, numbers to
' words, dictionary and spelling, direct replacements, pronunciation rules and punctuation
' cleanup. ImeTastera and FisPage serve key announcements and paging of an edit control, using the
' same loaded data.
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The ComClass attribute publishes the public members to COM clients under the three GUIDs below,
''' and the parameterless New lets COM create the object.
''' </summary>
<ComClass(BiserkoSolo.ClassId, BiserkoSolo.InterfaceId, BiserkoSolo.EventsId)> Public Class BiserkoSolo
#Region " COM GUIDs "
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4160c54a-2f67-4b32-af15-593d2f028ac3"
    Public Const InterfaceId As String = "d262a6da-0f1d-4eaa-9c4a-edd5c8075a77"
    Public Const EventsId As String = "1d12ee2c-5235-4f33-b670-ade91ddfcad5"
#End Region

#Region "ТЕСТИРАЊЕ"
    Const gconTestiranje As Boolean = False
    ''' <summary>
    ''' Sentence buffer shared by ReciSve and ReciSveZaFajl: both append incoming chunks to it and
    ''' cut processed pieces off its front, and Presek searches it, so text pending from one entry
    ''' point is also seen by the other.
    ''' </summary>
    Private gstrTekst As String
#End Region

#Region "CONST DECLARATIONS"
#Region "LANGUAGE SETTINGS CONST DECLARATIONS (ДОЗВОЉЕНИ МАКСИМУМИ)"
    ' Language Settings limits
    ' Максималан број дефинисаних секција у 
    ' Letters, Grouprules, Rules, Numeric.
    Private Const mintBrojSekcija As Short = 6

    ' Број дефинисаних слова у правилима
    Private mintBrojSlova As Short

    ' Број дефинисаних група у групним правилима
    Private mintBrojGrupa As Short

    ' Број правила за свако слово
    Private marintBrojPravila() As Short

    ' Максималан број дефинисаних десетица у броју
    Private Const mintBrojDesetica As Short = 7

    ' Број дефинисаних тастатура
    Private mintBrojTastatura As Short
    ''' <summary>
    ''' Number of keyboard lines read by J02ProcitajTastature, which skips the first file line;
    ''' ImeTastera searches indices 1 to this value.
    ''' </summary>
    Private mint1BrojTastatura As Short

    ' Број дефинисаних предфилтера
    Private mintBrojPredfiltera As Short
    ''' <summary>
    ''' Number of prefilter slots, one per ID listed in the speaker's "filter" setting; Filtriranje
    ''' tries the slots in that order.
    ''' </summary>
    Private mint1BrojPredfiltera As Short

#End Region


#Region "LANGUAGE SETTINGS CONST DECLARATIONS"

    Private Const lngVreme As Integer = 2700000

    ' The lenght of a flitered string
    Private Const mintDuzinaFiltera As Short = 1024 '&H400

    ' The length of tha keyboard string
    Private Const mintDuzinaTastature As Short = 1024 '&H400


#End Region

#Region "BibloTeka CONST DECLARATIONS"
    Const EM_GETSEL As Integer = &HB0
    Const EM_SETSEL As Integer = &HB1

    ''' <summary>
    ''' Besides scrolling in FisPage, Chr of this value is the marker character that PripremiTekst
    ''' and PripremiTekstZaFajl put in place of "...", so the three dots travel through the
    ''' space-splitting stages as one character; Interpunkcija turns it back into "." in mode 34.
    ''' </summary>
    Const EM_SCROLLCARET As Integer = &HB7
    Const EM_GETLINECOUNT As Integer = &HBA
    Const EM_LINEINDEX As Integer = &HBB
    Const EM_LINEFROMCHAR As Integer = &HC9
    Const EM_LINELENGTH As Integer = &HC1
#End Region

#Region "APPLICATION CONST DECLARATIONS"
    Const conPoruka1 As String = "number "
    Const conPoruka2 As String = "broj "
#End Region

#End Region

#Region "GLOBAL VARIABLE DECLARATION"

    Private gstrDDebug As String
    Private Enum Oblast
        Brojevi = 1
        Tastature = 2
        predfilter = 3
        Grupe = 4
        ZaglavljeSlova = 5
        Pravila = 6
    End Enum
#Region "LANGUAGE SETTINGS GLOBAL VARIABLE DECLARATION"

    ''' <summary>
    ''' Root of the language data; PisiUFajl also writes test.txt here.
    ''' </summary>
    Private mstrLSPut As String             ' Путања директоријума језичких подешавања
    Private mstrGlasSettings As String      ' Path and file name of languages.ini
    ''' <summary>
    ''' The "basics" section of this speaker file supplies the syllable, filter, dictionary and
    ''' digit options, several of which are read again on every call.
    ''' </summary>
    Private mstrGovornikSettings As String  ' Подешавања говорника
    Private mstrRulesPut As String
    Private mstrFiltersPut As String
    Private mstrKeyboardsPut As String
    Private mstrGroupsPut As String
    Private mstrReplacePut As String
    Private mstrNumbersPut As String
    Private mstrSymbolsPut As String

    ''' <summary>
    ''' Points at dictionary.dat in the folder named by the speaker's "dictfile" key, which need not
    ''' be this speaker's own folder.
    ''' </summary>
    Private mstrDictPath As String
    Private mintSpelling As Integer     '0 - Speak complete word
    '1 - Speak letters

    Private marstrZamenaDirektnoIz() As String  ' Низови који се замењују
    ''' <summary>
    ''' Both replacement arrays are filled from index 1; index 0, the first file line, is never
    ''' used.
    ''' </summary>
    Private marstrZamenaDirektnoU() As String   ' Низови којима се замењују
    ''' <summary>
    ''' Number of replacement pairs; IzvrsiDirektneZamene applies pairs 1 to this value in order.
    ''' </summary>
    Private mlngBrojZamena As Integer
#End Region

#End Region


#Region "LANGUAGE SETTINGS USER-DEFINED DATA TYPES DECLARATION"

#Region "Upravljanje tastaturama"

    Private Structure Tastatura
        Public Sub Initialize()
            ReDim arlngTastaturaBezShifta(53)
            ReDim arlngTastaturaSaShiftom(53)
        End Sub

        Dim lngIDTastature As Integer
        Dim strImeTastature As String
        <VBFixedArray(53)> Dim arlngTastaturaBezShifta() As Integer
        <VBFixedArray(53)> Dim arlngTastaturaSaShiftom() As Integer
    End Structure

    ''' <summary>
    ''' One line of keyboards.dat: a layout ID, a name, and two strings indexed by the key code that
    ''' ImeTastera extracts, giving the character without and with Shift.
    ''' </summary>
    Private Structure Tastatura1
        Dim lngIDTastature As Integer
        Dim strImeTastature As String
        Dim strTastaturaBezShifta As String
        Dim strTastaturaSaShiftom As String
    End Structure

#End Region

#Region "LANGUAGE SETTINGS STRUCTURES DEFITION"

#Region "Header Information"
    Private Structure Sekcija
        Dim lngUkupno As Integer
        Dim lngDuzina As Integer
        Dim lngStart As Integer
    End Structure

    Private Structure Zaglavlje
        Dim udtSekcija As Sekcija
        Dim intJezik As Short
        Dim lngInput As Integer
        Dim strKombinacijaJezika As String
    End Structure
#End Region

#Region " Numeric Information"
    ''' <summary>
    ''' Rows of the number-word table, matching keys d01 to d07 in numbers.ini. DrugaDesetica is
    ''' indexed by the units digit of a teen. Hiljade, Milioni and Milijarde are indexed by a
    ''' group's units digit, with index 0 used after a teen.
    ''' </summary>
    Private Enum Broj As Integer
        Cifre = 1
        DrugaDesetica = 2
        Desetice
        Stotine
        Hiljade
        Milioni
        Milijarde
    End Enum

    ''' <summary>
    ''' Ten strings, index 0 to 9, one word per digit value for a single Broj row.
    ''' </summary>
    Private Structure Desetica
        Dim arstrDefinicije() As String
    End Structure

    Private Structure Brojdef
        Dim arudtSveDesetice() As Desetica
    End Structure
#End Region

#Region "Grouprules Information"
    ''' <summary>
    ''' One line of groups.dat; strNiz is a character set tested with InStr. Group 1 is the set of
    ''' readable letters used by PripremiTekst and PripremiIzgovor, and rule fields refer to other
    ''' groups by their number.
    ''' </summary>
    Private Structure Grupa
        Dim intBrojSlova As Short
        Dim strIme As String
        Dim strNiz As String
    End Structure
#End Region


#Region "Rules Information"
    Private Structure Pravilo
        Public Sub Initialize()
            ReDim arstrPravilo(6)
        End Sub
        <VBFixedArray(6)> Dim arstrPravilo() As String
    End Structure

    Private Structure PravilaSlova
        Dim arudtPravila() As Pravilo
    End Structure
    ''' <summary>
    ''' One rule split on "|": fields 1 to 5 are the pattern for a five-character window and field 6
    ''' is the replacement; field 0 is never read.
    ''' </summary>
    Private Structure Pravilo1
        Dim arstrPravilo() As String
    End Structure

    Private Structure PravilaSlova1
        Dim arudtPravila() As Pravilo1
    End Structure
#End Region

#End Region

#Region "DICTIONARY USER-DEFINED DATA TYPES DECLARATION"
    ''' <summary>
    ''' One prefilter. arintUlaz holds character codes from index 1, ended by the first 0. strIzlaz
    ''' holds the outputs in three-character slots, where slot k belongs to code k.
    ''' </summary>
    Private Structure predfilter
        Dim lngID As Integer
        Dim strIme As String
        Dim arintUlaz() As Short
        Dim strIzlaz As String
    End Structure

    ''' <summary>
    ''' One dictionary block for a starting letter: element 0 is the letter, and element n holds the
    ''' entries that Recnik scans when the candidate length is n.
    ''' </summary>
    Private Structure tRecnik
        Dim arstrRSlovo() As String
    End Structure
#End Region
#End Region


#Region "LANGUAGE SETTINGS PUBLIC VARIABLE DECLARATION"
    Private Enum JawsInformation
        GetSynthLanguages = 1
        GetActiveSynthLanguage = 2
        GetJAWSSettingsDirectory = 3
    End Enum
#Region " Numeric Information"
    Private mudtZaglavlje As Zaglavlje
    Private marudtSekcija() As Sekcija
    Private marudtGrupa() As Grupa
    Private marudtZaglavljeSlova() As Sekcija
    Private marudtSvaPravila() As PravilaSlova1
    ''' <summary>
    ''' Rule blocks read from rules.dat; block k belongs to the k-th character of the group 1
    ''' string.
    ''' </summary>
    Private marudtSvaPravila1() As PravilaSlova1
    ''' <summary>
    ''' Number words read by J01ProcitajBrojeve and used by BrojUTekst.
    ''' </summary>
    Private mudtBrojdef As Brojdef

#End Region


#Region "LANGUAGE SETTINGS PUBLIC VARIABLES DECLARATION"

    Private marudtTastature() As Tastatura
    ''' <summary>
    ''' Keyboard tables at indices 1 to mint1BrojTastatura; the array stays unallocated when
    ''' keyboards.dat has a single line.
    ''' </summary>
    Private marudtTastature1() As Tastatura1
    ''' <summary>
    ''' Prefilters kept in the order of the speaker's filter IDs.
    ''' </summary>
    Private marudtPredfilter() As predfilter
#End Region
#End Region

#Region "DICTIONARY PUBLIC VARIABLE DECLARATION"
    'Recnici
    Private garintDict(64, 16, 2) As Short

    ''' <summary>
    ''' Dictionary blocks; block j belongs to the j-th character of gstrNizSlova.
    ''' </summary>
    Private garudtRecnik() As tRecnik


#End Region

#Region "USEER-DEFINED PUBLIC PROCEDURES DECLARATION"

    Private Declare Function GetFocus Lib "user32" () As Integer

    ''' <summary>
    ''' Lets a COM client read the status left by construction. A value of 0 or 20 means the
    ''' language data was loaded. The other values set in InicijalizacijaBiserkoSolo identify the
    ''' first missing folder or file.
    ''' </summary>
    Public Function ProbaFistre() As Short
        ProbaFistre = gintError
    End Function

#End Region

#Region "PROCEDURES DEFINITION"

#Region " Map user-friendly to programer-friendly terms"

    ''' <summary>
    ''' Runs from New, and the order matters. Komponente may set status 20. Path setup then stops at
    ''' the first missing file with its own code. The loaders run only for 0 or 20, because each
    ''' reads a path that is set only when every earlier check passed.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Komponente()

        InicijalizacijaBiserkoSolo("BiserkoSolo")

        ' Дозвољени кодови грешке
        Select Case gintError
            ' Any other code leaves all tables empty. ObradaTeksta, ObradaTekstaZaFajl,
            ' FiltrirajZaRecnik and ImeTastera check gintError before they use the tables.
            Case 0, 20
                ProcitajJezik()
                ProcitajRecnik()

                ' Symbols must be loaded before any text call, because PripremiTekst,
                ' ObradaPozicije, PripremiTekstZaFajl and ImeTastera all index garstrSimboli.
                ProcitajSimbole()

                ProcitajDirektneZamene()
        End Select
    End Sub

    ''' <summary>
    ''' Passes fixed strings and lngVreme to the shared Postavi helpers, runs OsnovniPodaci and
    ''' Ideja3g, and then checks gintIdeja3g; a value outside 100 to 102 sets status 20, which the
    ''' constructor still accepts for loading.
    ''' </summary>
    Private Sub Komponente()
        gstrImeKomponente = "Komplet"
        gintRedniKomponente = 0

        PostaviFirmu("Insert")
        PostaviProgram("RSCommander 1.0")
        PostaviKomponentu("BiserkoSolo")

        PostaviIdeju3v(lngVreme)

        OsnovniPodaci()
        Ideja3g()

        If gintIdeja3g < 100 Or gintIdeja3g > 102 Then
            gintError = 20
        End If
    End Sub
#End Region

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Loads the language tables from the paths set during initialization; the loaders that split a
    ''' whole file skip its first record, index 0 after splitting.
    ''' </summary>
    Private Sub ProcitajJezik()

#Region "INPUT, PROCESSING & OUTPUT"

        J01ProcitajBrojeve()            ' Loading Numbers
        J02ProcitajTastature()          ' Loading keyboards
        J03ProcitajFiltere()            ' Loading filters
        J04ProcitajGrupe()              ' Groups
        J05ProcitajPravila()            ' Rules

#End Region

    End Sub

    ''' <summary>
    ''' Splits dictionary.dat into letter blocks on "&lt;&lt;01&gt;&gt;" and each block into
    ''' sections on "&lt;&lt;02&gt;&gt;", skipping any text before the first "&lt;&lt;01&gt;&gt;".
    ''' gstrNizSlova collects each block's section 0 with line breaks removed. Recnik finds a block
    ''' by a letter's position in that string, so every header must be exactly one character for
    ''' positions and block indices to line up.
    ''' </summary>
    Public Sub ProcitajRecnik()
        Dim arstrRecnik() As String
        Dim strText As String
        Dim intI As Short
        Dim intUB As Short

        gstrNizSlova = ""
        strText = mstrDictPath
        strText = ProcitajBinarno(strText, True)
        arstrRecnik = Split(strText, "<<01>>")
        ' intUB is the last block index; block 0 stays empty.
        intUB = UBound(arstrRecnik)
        ReDim garudtRecnik(intUB)

        For intI = 1 To intUB
            strText = arstrRecnik(intI)

            ' Делови речника по почетном слову
            garudtRecnik(intI).arstrRSlovo = Split(strText, "<<02>>")

            gstrNizSlova &= Replace(garudtRecnik(intI).arstrRSlovo(0), vbCrLf, "")
        Next intI


    End Sub

#Region "FIRST LEVEL PROCEDURES DEFINITIONS"

    ' Замена знакова са акцентима знаковима из предфилтера

    Private Sub Filtriranje(ByRef strTekst As String)
        Dim intBrojSlova As Short
        Dim intBrojPredfiltera As Short
        Dim intI As Short
        Dim intJ As Short
        Dim intK As Short
        Dim intID As Short
        Dim strI As String ' Mini text
        Dim strK As String ' Midi text
        Static lngBrojPoziva As Integer
        ' Pripremne vrednosti
        strK = ""
        lngBrojPoziva += 1

        intBrojPredfiltera = mint1BrojPredfiltera

        intBrojSlova = Len(strTekst)
        ' Each character is looked up in the prefilters in order, and the first filter whose code
        ' list contains it wins. The character is then replaced by the trimmed three-character
        ' slot at the same position in strIzlaz; for example, a match at code index 2 takes
        ' Mid(strIzlaz, 4, 3). Replacements are not filtered again, and unmatched characters are
        ' copied unchanged.
        For intI = 1 To intBrojSlova
            intID = 0
            strI = Mid(strTekst, intI, 1)
            For intJ = 1 To intBrojPredfiltera

                For intK = 1 To 128
                    ' A 0 ends the code list, so a slot whose ID was not found in filters.dat,
                    ' which is all zeros, matches nothing.
                    If marudtPredfilter(intJ).arintUlaz(intK) = 0 Then Exit For
                    If marudtPredfilter(intJ).arintUlaz(intK) = AscW(strI) Then
                        intID = intK
                        Exit For
                    End If
                Next intK

                If intID > 0 Then
                    ' Trim lets a slot hold one or two characters padded with spaces; a slot made
                    ' only of spaces removes the character.
                    strI = Trim(Mid(marudtPredfilter(intJ).strIzlaz, intID * 3 - 2, 3))
                    Exit For
                End If
            Next intJ

            strK = strK & strI
        Next intI
        strTekst = strK


    End Sub

    ''' <summary>
    ''' Gives public access to the prefilter alone. Any nonzero status, 20 included, returns an
    ''' empty string. Because strTekst is ByRef, a caller's variable is replaced by the filtered
    ''' text as well.
    ''' </summary>
    Public Function FiltrirajZaRecnik(ByRef strTekst As String) As String
        ' -------------------------------------------------
        ' Сврха процедуре:
        '   Филтрирање текста за речник
        '
        ' Аргументи процедуре:
        '   Улазни: strTekst
        '   Повратна вредност: филтрирани strTekst
        ' ---------------------------------------------------

        If gintError > 0 Then
            FiltrirajZaRecnik = ""
            Exit Function
        End If

        Filtriranje(strTekst)
        FiltrirajZaRecnik = strTekst

    End Function

#End Region

#Region "SECOND LEVEL PROCEDURES DEFINITION"

    ''' <summary>
    ''' Keeps at most three characters of any run of one repeated non-digit character. strText0
    ''' holds the current run: a character already in it extends the run, and any other character or
    ''' any digit starts a new run of one. For example, "nooooo" gives "nooo", while "111111" stays
    ''' whole because digits never extend a run. Runs of spaces are cut in the same way.
    ''' </summary>
    Private Sub UkloniPonavljanja(ByRef strTekst As String)
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Скраћивање дугачких низова поновљених слова
        '
        ' Аргументи процедуре:
        '       Улаз/Излаз: strTekst
        ' ---------------------------------------------------
        Dim intUB As Short
        Dim intI As Short
        Dim strK As String
        Dim strText0 As String
        Dim strText01 As String

        strText0 = "" ' последњи низ поновљених слова
        strText01 = ""   ' Излазни текст
        intUB = Len(strTekst)
        For intI = 1 To intUB
            strK = Mid(strTekst, intI, 1)
            If Not (IsNumeric(strK)) And InStr(strText0, strK) > 0 Then
                strText0 = strText0 & strK
            Else
                strText0 = strK
            End If
            ' skraćivanje predugačkih ponovljenih podnizova grafema.
            If Len(strText0) <= 3 Then strText01 = strText01 & strK
        Next intI
        strTekst = strText01

    End Sub

    ''' <summary>
    ''' Splits a word into segments that each end at a separator character from the speaker's
    ''' "Syllable separators", merges any tail after the last separator into the last segment, and
    ''' inserts a space before one segment chosen by the segment count. For example, with separators
    ''' "aeiou", "banana" gives "ba", "na", "na"; if the three-segment choice is 2, the word becomes
    ''' "ba nana".
    ''' </summary>
    Private Sub GlobalnaObradaReci(ByRef strRec As String)
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Растављање речи на слогове и уметање размака
        '       испред изабраног слога
        '
        ' Аргументи процедуре:
        '       Улаз/Излаз: strRec - реч
        ' --------------------------------------------------------
        Dim strText1 As String
        Dim strText11 As String
        Dim strPrefiksi() As String
        Dim intPrefiks As Short
        Dim intLUKL As Integer
        Dim intI As Integer
        Dim strI As String

        strText11 = ""

        strText1 = ""

        If strRec = "" Then Exit Sub


        Dim strSyllableSeparators As String
        Dim strSyllableMembers As String
        Dim arstrMembers() As String
        Dim intBrojSloga As Short

        ' Both settings are read from the INI file on every call. "Syllable string" must hold at
        ' least twelve "|"-separated fields, because indices up to 11 are read below.
        strSyllableSeparators = IniProcitajString(mstrGovornikSettings, "basics", "Syllable separators")
        strSyllableMembers = IniProcitajString(mstrGovornikSettings, "basics", "Syllable string")

        arstrMembers = Split(strSyllableMembers, "|")

        intLUKL = Len(strRec)
        ReDim strPrefiksi(intLUKL)
        For intI = 1 To intLUKL
            strI = Mid(strRec, intI, 1)

            strText1 &= strI

            If InStr(strSyllableSeparators, strI) > 0 Then
                intBrojSloga += 1
                ' strPrefiksi has one slot per character, which is enough because a word cannot
                ' have more separators than characters.
                strPrefiksi(intBrojSloga) = strText1
                strText1 = ""
                strText11 = stringChopLeft(strRec, intI)
            End If
        Next intI

        ' A word with no separator counts as one segment and is returned unchanged.
        If intBrojSloga = 0 Then intBrojSloga = 1
        strPrefiksi(intBrojSloga) &= strText11

        ReDim Preserve strPrefiksi(intBrojSloga)

        If intBrojSloga = 1 Then
            Exit Sub
        Else
            ' Each segment count has its own fields, tried in a fixed fallback order until one
            ' gives a nonzero value. Five segments fall back from field 10 to field 11, and six or
            ' more use field 11 only.
            Select Case intBrojSloga
                Case Is > 5
                    intPrefiks = Val(arstrMembers(11))
                Case 5
                    intPrefiks = Val(arstrMembers(10))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(11))

                Case 4
                    intPrefiks = Val(arstrMembers(7))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(9))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(8))

                Case 3
                    intPrefiks = Val(arstrMembers(4))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(6))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(9))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(5))
                Case 2
                    intPrefiks = Val(arstrMembers(1))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(3))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(6))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(9))
                    If intPrefiks = 0 Then intPrefiks = Val(arstrMembers(2))
                Case Else
            End Select

            ' A negative choice counts from the end: with 4 segments, -1 gives 4 + (-1) + 1 = 4,
            ' the last segment. A result of 0 or 1 adds no space, since nothing may come before
            ' the first segment.
            If intPrefiks < 0 Then intPrefiks = intBrojSloga + intPrefiks + 1
            If intPrefiks <= 1 Then Exit Sub
            strPrefiksi(intPrefiks) = " " & strPrefiksi(intPrefiks)
            ' strPrefiksi(0) is never filled, so the joined word starts with the first segment.
            strRec = Join(strPrefiksi, "")
        End If


    End Sub


    Private Sub RecUSlova(ByRef strTekst As String)
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Разлагање речи без самогласника на слова
        '
        ' Аргументи процедуре:
        '       УЛАЗ: strTekst - Текст у коме се раде замене
        '       ИЗЛАЗ: strTekst - обрађени текст
        ' ---------------------------------------------------

        Dim arstrRec() As String
        Dim arintRec() As Short
        Dim bolObradaSloga As Boolean
        Dim bolRecnik As Boolean
        Dim bolSamoglasnik As Boolean
        Dim intUB As Short
        Dim strNovaRec As String
        Dim strRec As String
        Dim strI As String
        Dim strSamoglasnici As String
        Dim intBrojSamoglasnika As Short
        Dim intBrojSlova As Short
        Dim intI As Short
        Dim intJ As Short
        Dim intK As Short

        strNovaRec = ""

        ' Uses a fixed vowel list, independent of the language files; the text was already
        ' lowercased by PripremiTekst or PripremiTekstZaFajl, so lowercase forms are enough.
        strSamoglasnici = "aeiouröyáéíóú"
        intBrojSamoglasnika = Len(strSamoglasnici)

        'Obrada na bazi recnika
        If Val(GetFisOpcija("dictionary")) = 1 Then

            ' Both options are read from the speaker settings on every call; syllable splitting
            ' runs only when the dictionary is on and finds no entry for the word.
            bolRecnik = True
        End If

        'Obrada po slogovima
        If Val(GetFisOpcija("Syllable processing")) = 1 Then

            bolObradaSloga = True
        End If

        ' Padding with one space on each side makes Split give an empty first and last element; "
        ' a b " splits into four elements, with the words at 1 and 2. Loop index intI is one above
        ' the word index, so arintRec(intI - 1) and arintRec(intI + 1) are always valid neighbour
        ' slots in the second pass.
        strTekst = " " & strTekst & " "

        arstrRec = Split(strTekst, " ")
        intUB = UBound(arstrRec) + 1
        ReDim arintRec(intUB)
        For intI = 2 To intUB - 1
            strRec = arstrRec(intI - 1)

            If bolRecnik Then
                ' Recnik returns flag bits for the word and may rewrite strRec; 0 means no
                ' dictionary entry, and only that case is passed to syllable splitting.
                intK = Recnik(strRec)
                arintRec(intI) = intK
                If intK = 0 Then
                    If bolObradaSloga Then
                        GlobalnaObradaReci(strRec)
                    End If

                End If
            End If

            intBrojSlova = Len(strRec)
            bolSamoglasnik = False
            For intJ = 1 To intBrojSamoglasnika
                If InStr(strRec, Mid(strSamoglasnici, intJ, 1)) > 0 Then
                    bolSamoglasnik = True
                    Exit For
                End If
            Next intJ

            ' Реч без самогласника се изговара слово по слово
            If Not (bolSamoglasnik) Then
                ' A word containing none of the listed vowels is spelled letter by letter with
                ' spaces between, so "pst" becomes "p s t", and it gets the bezVokala flag.
                strI = ""
                For intJ = 1 To intBrojSlova
                    strI = strI & Mid(strRec, intJ, 1) & " "
                Next intJ
                strRec = stringChopRight(strI, 1)
                arintRec(intI) = arintRec(intI) + TipReci.bezVokala
            End If


            ' The first and last flags let the second pass keep a space where a clitic has no
            ' neighbour to join.
            If intI = 2 Then
                arintRec(intI) = arintRec(intI) + TipReci.prva
            End If

            If intI = intUB - 1 Then
                arintRec(intI) = arintRec(intI) + TipReci.poslednja
            End If


            arstrRec(intI - 1) = strRec
        Next intI
        ' The second pass joins clitics using the flags. A proklitika word is written without a
        ' trailing space so it fuses with the next word, unless the next word was spelled out or
        ' this is the last word. An enklitika word removes the space before it to fuse with the
        ' previous word, unless that word was spelled out or this is the first word. Every other
        ' word gets one trailing space.
        For intI = 2 To intUB - 1
            strRec = arstrRec(intI - 1)
            If (arintRec(intI) And TipReci.proklitika) = TipReci.proklitika Then
                If (arintRec(intI + 1) And TipReci.bezVokala) = TipReci.bezVokala Then
                    strNovaRec = strNovaRec & strRec & " "
                ElseIf (arintRec(intI) And TipReci.poslednja) = TipReci.poslednja Then
                    strNovaRec = strNovaRec & strRec & " "
                Else
                    strNovaRec = strNovaRec & strRec
                End If
            ElseIf (arintRec(intI) And TipReci.enklitika) = TipReci.enklitika Then
                If (arintRec(intI - 1) And TipReci.bezVokala) = TipReci.bezVokala Then
                    strNovaRec = strNovaRec & strRec & " "
                ElseIf (arintRec(intI) And TipReci.prva) = TipReci.prva Then
                    strNovaRec = strNovaRec & strRec & " "
                Else
                    strNovaRec = stringChopRight(strNovaRec, 1) & strRec & " "
                End If
            Else
                strNovaRec = strNovaRec & strRec & " "
            End If
        Next intI
        ' Whenever the text holds a word, the result ends with a space.
        strTekst = strNovaRec
    End Sub

    Private Sub PripremiIzgovor(ByRef strTekst As String)
        Dim arstrText() As String
        Dim intLUK As Short
        Dim intI As Short
        Dim intJ As Short
        Dim intK As Short
        Dim intP As Short
        Dim strNoviTekst As String
        Dim strJ As String
        Dim strP As String
        ' Замена слова према правилима изговора у зависности од суседних слова

        strNoviTekst = ""
        ReDim arstrText(5)

        ' Two spaces of padding on each side give every character in the loop a full window of
        ' five, from two characters before it to two after.
        strTekst = "  " & strTekst & "  "
        intLUK = Len(strTekst)
        For intI = 3 To intLUK - 2

            strP = Mid(strTekst, intI, 1)   ' Централно слово

            ' intP is the character's position in group 1 and also the index of its rule block, so
            ' rules.dat blocks must follow the order of the group 1 string. A space that is not in
            ' group 1 gets intP 0, and block 0 has no rules.
            intP = InStr(marudtGrupa(1).strNiz, strP)
            If InStr(" ", strP) <> 0 Or intP <> 0 Then
                ' Попуњавање секвенце
                For intJ = 1 To 5
                    ' The window is taken from the input text, not from the output being built, so
                    ' a replacement never changes the context seen by later characters.
                    arstrText(intJ) = Mid(strTekst, intI - 3 + intJ, 1)
                Next intJ
                ' Rules are tried in file order, and the first rule whose five fields all match
                ' replaces the character with field 6, which may be longer or shorter than one
                ' character. A field equal to 2 matches anything. Any other number is replaced by
                ' that group's character set, and any other text is itself a character set. A
                ' field matches when the window character occurs in it.
                For intJ = 1 To marintBrojPravila(intP)
                    For intK = 1 To 5
                        strJ = marudtSvaPravila1(intP).arudtPravila(intJ).arstrPravilo(intK)

                        If Val(strJ) = 2 Then
                        Else
                            If IsNumeric(strJ) Then
                                ' For example, if group 3 holds "bcd", a field "3" in position 4
                                ' requires the character right after the centre to be b, c or d.
                                strJ = marudtGrupa(Val(strJ)).strNiz
                            End If
                            ' The jump lands just before Next intJ, so the current rule is
                            ' abandoned at its first failing field and the next rule is tried.
                            If InStr(strJ, arstrText(intK)) = 0 Then GoTo SledecePravilo
                        End If
                    Next intK
                    strP = marudtSvaPravila1(intP).arudtPravila(intJ).arstrPravilo(6)
                    Exit For
SledecePravilo:
                Next intJ
            End If
            strNoviTekst &= strP
        Next intI

        strTekst = strNoviTekst

    End Sub


    Private Sub BrojUTekst(ByRef strTekst As String)
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Претварање бројева у речи
        '
        ' Аргументи процедуре:
        '       Улаз/Излаз: strTekst - текст
        '
        ' Дефиниција процедуре:
        '       Бројеви од 2 до 12 цифара се изговарају по групама
        ' од по три цифре, остали цифра по цифра.
        ' ---------------------------------------------------

        Dim arstrCifre() As String
        Dim intBrojSloga As Short
        Dim intBrojCifara As Short
        Dim intI, intJ As Short
        Dim arintDesetica() As Short
        Dim intDD As Integer        ' Stotine
        Dim intD As Integer         ' Desetice
        Dim intC As Integer         ' Cifre
        Dim strRecUK, strRec, strBroj As String
        Dim intNumerics As Short
        Dim strText0 As String
        Static lngBrojPoziva As Integer

        strText0 = ""

        lngBrojPoziva += 1  ' бројач позива

        ' When the speaker's "cifre" setting is nonzero, every number is read digit by digit.
        intNumerics = Val(IniProcitajString(mstrGovornikSettings, "basics", "cifre"))

        arstrCifre = Split(strTekst, " ")
        intBrojSloga = UBound(arstrCifre) + 1

        ' intBrojSloga is reused inside as the group count; VB evaluates the For limit once, so
        ' the outer loop still visits every token.
        For intI = 1 To intBrojSloga
            strRec = arstrCifre(intI - 1)
            strRec = Trim(strRec)

            ' A token is treated as a number only if IsNumeric accepts it after Trim; any other
            ' token is copied unchanged.
            If IsNumeric(strRec) Then

                strRecUK = ""


                intBrojCifara = Len(strRec)
                ' Grouped reading needs 2 to 12 digits, the digit setting at 0 and a nonzero first
                ' digit; "7", "0123" and any number of 13 or more digits are read digit by digit
                ' instead.
                If intBrojCifara >= 2 And intBrojCifara <= 12 And intNumerics = 0 And Val(Left(strRec, 1)) > 0 Then
                    ' Групе по три цифре
                    intBrojSloga = Int(intBrojCifara / 3) + IIf(intBrojCifara Mod 3 > 0, 1, 0)
                    ' Left-pads with zeros to whole groups of three. For example, "1234" has 4
                    ' digits, so Int(4 / 3) + 1 = 2 groups, the text becomes "001234" and the
                    ' groups are 1 and 234.
                    strRec = New String("0"c, intBrojSloga * 3 - intBrojCifara) & strRec
                    ReDim arintDesetica(intBrojSloga)
                    For intJ = 1 To intBrojSloga
                        arintDesetica(intJ) = Val((Mid(strRec, (intJ - 1) * 3 + 1, 3)))
                    Next intJ


                    For intJ = 1 To intBrojSloga

                        ' Splits a group into hundreds, tens and units, so 234 gives 2, 3 and 4.
                        intDD = Int(arintDesetica(intJ) / 100)
                        intD = Int((arintDesetica(intJ) - intDD * 100) / 10)
                        intC = arintDesetica(intJ) - intDD * 100 - intD * 10

                        ' An all-zero group after the first is silent, so 1000 is read from its
                        ' first group alone.
                        If (intDD + intD + intC) = 0 And intJ > 1 Then Continue For
                        ' The hundreds word always comes first, taken from index 0 when the
                        ' hundreds digit is 0.
                        strBroj = mudtBrojdef.arudtSveDesetice(Broj.Stotine).arstrDefinicije(intDD)
                        Select Case intD
                            Case 0
                                ' intBrojSloga - intJ + 1 is the group's place from the right: 1
                                ' for units, 2 for Hiljade, 3 for Milioni, 4 for Milijarde. For
                                ' 1234, group 1 is at place 2 with tens 0 and gives Stotine(0) and
                                ' Hiljade(1), while group 2 gives Stotine(2), Desetice(3) and
                                ' Cifre(4).
                                Select Case intBrojSloga - intJ + 1
                                    Case 1
                                        If intC > 0 Then
                                            If intDD = 0 Then
                                                strBroj &= mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(intC)
                                            Else
                                                strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(intC)
                                            End If
                                        End If
                                    Case 2
                                        If intDD > 0 Then strBroj &= " "
                                        strBroj &= mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(intC)
                                    Case 3
                                        If intDD > 0 Then strBroj &= " "
                                        strBroj &= mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(intC)
                                    Case 4
                                        If intDD > 0 Then strBroj &= " "
                                        strBroj &= mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(intC)
                                End Select

                                ' Друга десетица
                            Case 1
                                ' With a tens digit of 1, the teen word comes from DrugaDesetica
                                ' by the units digit, and the scale word uses index 0 of its row.
                                If intDD > 0 Then
                                    strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.DrugaDesetica).arstrDefinicije(intC)
                                Else
                                    strBroj &= mudtBrojdef.arudtSveDesetice(Broj.DrugaDesetica).arstrDefinicije(intC)
                                End If
                                Select Case intBrojSloga - intJ + 1
                                    Case 1
                                    Case 2
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(0)
                                    Case 3
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(0)
                                    Case 4
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(0)
                                End Select
                            Case Else
                                ' With tens digits 2 to 9, the tens word comes first, then the
                                ' units word in the last group or, in higher groups, the scale
                                ' word chosen by the units digit.
                                If intDD > 0 Then
                                    strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Desetice).arstrDefinicije(intD)
                                Else
                                    strBroj &= mudtBrojdef.arudtSveDesetice(Broj.Desetice).arstrDefinicije(intD)
                                End If
                                Select Case intBrojSloga - intJ + 1
                                    Case 1
                                        If intC > 0 Then strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(intC)
                                    Case 2
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(intC)
                                    Case 3
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(intC)
                                    Case 4
                                        strBroj &= " " & mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(intC)
                                End Select
                        End Select


                        ' Groups are joined with single spaces, and the first group adds none.
                        If intJ = 1 Then
                            strRecUK &= strBroj
                        Else
                            strRecUK &= " " & strBroj
                        End If


                    Next intJ

                Else    ' Цифра по цифра
                    For intJ = 1 To intBrojCifara
                        intC = Val(Mid(strRec, intJ, 1))

                        If intJ > 1 Then
                            strRecUK &= " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(intC)
                        Else
                            strRecUK &= mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(intC)
                        End If

                    Next intJ

                End If
                ' These rewrites apply only when the result begins with the phrase, and Replace
                ' then changes every occurrence within that number.
                If InStr(strRecUK, "jedna hiljada") = 1 Then
                    strRecUK = Replace(strRecUK, "jedna hiljada", "hiljadu")
                End If
                If InStr(strRecUK, "jedna tisuća") = 1 Then
                    strRecUK = Replace(strRecUK, "jedna tisuća", "tisuću")
                End If
                strRec = strRecUK
                strText0 = strText0 & strRec & " "
            Else
                strText0 = strText0 & strRec & " "

            End If
        Next intI

        ' Removes the trailing space added after the last token.
        strTekst = stringChopRight(strText0, 1)


    End Sub

    ' Замена речи of, item, items, level, row и column симболима
    ' када уз њих стоји број.
    Private Function ObradaPozicije(ByRef strTekst As String) As String
        Dim arstrRej() As String
        Dim intUK As Short
        Dim intI As Short
        Dim strI As String
        Dim strText0 As String

        strText0 = ""
        ' Sentinel words at both ends make arstrRej(intI - 2) and arstrRej(intI) exist for every
        ' real word, so the neighbour checks stay inside the array.
        strTekst = "start " & strTekst & " end"

        arstrRej = Split(strTekst, " ")
        intUK = UBound(arstrRej) + 1
        For intI = 1 To intUK
            strI = LCase(arstrRej(intI - 1))
            ' The keyword itself is replaced by its symbol and the number stays. "of", "item" and
            ' "items" test the word before them, while "level", "row" and "column" test the word
            ' after.
            Select Case strI
                Case "of"
                    If IsNumeric(arstrRej(intI - 2)) Then arstrRej(intI - 1) = garstrSimboli(simboli.PositionText)
                Case "item"
                    If IsNumeric(arstrRej(intI - 2)) Then arstrRej(intI - 1) = garstrSimboli(simboli.SingleItemText)
                Case "items"
                    If IsNumeric(arstrRej(intI - 2)) Then arstrRej(intI - 1) = garstrSimboli(simboli.PluralItemTekst)
                Case "level"
                    If IsNumeric(arstrRej(intI)) Then arstrRej(intI - 1) = garstrSimboli(simboli.LevelText)
                Case "row"
                    If IsNumeric(arstrRej(intI)) Then arstrRej(intI - 1) = garstrSimboli(simboli.RowText)
                Case "column"
                    If IsNumeric(arstrRej(intI)) Then arstrRej(intI - 1) = garstrSimboli(simboli.ColumnText)
            End Select
        Next intI

        ' Joins only elements 1 to intUK - 2, which drops the sentinels, then removes the last
        ' space.
        For intI = 2 To intUK - 1
            strText0 &= arstrRej(intI - 1) & " "
        Next intI
        intI = 1
        strText0 = stringChopRight(strText0, intI)

        ObradaPozicije = strText0

    End Function
#End Region

#Region "THIRD LEVEL PROCEDURES DEFINITION"

    ''' <summary>
    ''' Removes the " ' " marks that text preparation puts around punctuation, so each mark rejoins
    ''' its neighbours. In mode 34 the "..." marker also becomes a single "."; other modes keep the
    ''' marker character.
    ''' </summary>
    Private Sub Interpunkcija(ByRef strTekst As String, ByRef intNacin As Short)

        strTekst = Replace(strTekst, " ' ", "")
        If intNacin = 34 Then
            strTekst = Replace(strTekst, Chr(EM_SCROLLCARET), ".")
        End If
    End Sub

    ''' <summary>
    ''' Appends a line to test.txt under the language settings folder through TekstUFajl; a nonzero
    ''' intNacin is written in parentheses after the line break, so it starts the next line.
    ''' </summary>
    Private Sub PisiUFajl(ByRef strText As String, Optional ByRef intNacin As Short = 0)
        Dim strPUT As String
        Dim strText0 As String

        strPUT = mstrLSPut & "\test.txt"
        strText0 = strText & vbCrLf
        If intNacin > 0 Then strText0 &= " (" & VB6.Format(intNacin) & ")"
        TekstUFajl(strPUT, strText0, 3)
    End Sub


    Private Function Presek() As Short
        Dim intPos1 As Short
        Dim intPos2 As Short
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Тражи прекид говорног низа.
        '
        ' Аргументи процедуре:
        '       Улаз: gstrTekst - текст чији се прекиди траже
        '       Повратна вредност:  pozicija prekida ili nula ako ga nema.
        '
        ' Дефиниција процедуре:
        '   Прекиди се траже од краја текста.
        ' ---------------------------------------------------

        If IsNumeric(Right(gstrTekst, 1)) Then
            ' A buffer whose last character is a digit is cut at its full length.
            intPos1 = Len(gstrTekst)
            intPos2 = intPos1
        Else
            ' Marks are tried in a fixed priority, ? then ! then ... then . then ; then :, and
            ' each search takes the last occurrence of that mark, so a later mark of lower
            ' priority stays in the buffer. A quote right after the mark is included in the cut.
            ' In "Da? Ne." the cut falls after "?" at position 3, leaving " Ne." for a later call.
            intPos1 = InStrRev(gstrTekst, "?")

            If intPos1 > 0 Then
                If Mid(gstrTekst, intPos1 + 1, 1) = Chr(&H22) Then
                    intPos2 = intPos1 + 1
                Else
                    intPos2 = intPos1
                End If
            Else
                intPos1 = InStrRev(gstrTekst, "!")
                If intPos1 > 0 Then
                    If Mid(gstrTekst, intPos1 + 1, 1) = Chr(&H22) Then
                        intPos2 = intPos1 + 1
                    Else
                        intPos2 = intPos1
                    End If
                Else

                    ' A "..." cut ends at intPos1 + 2, or at intPos1 + 3 when a quote follows it.
                    intPos1 = InStrRev(gstrTekst, "...")
                    If intPos1 > 0 Then
                        If Mid(gstrTekst, intPos1 + 3, 1) = Chr(&H22) Then
                            intPos2 = intPos1 + 3
                        Else
                            intPos2 = intPos1 + 2
                        End If
                    Else
                        intPos1 = InStrRev(gstrTekst, ".")
                        If intPos1 > 0 Then
                            If Mid(gstrTekst, intPos1 + 1, 1) = Chr(&H22) Then
                                intPos2 = intPos1 + 1
                            Else
                                intPos2 = intPos1
                            End If
                        Else
                            intPos1 = InStrRev(gstrTekst, ";")
                            If intPos1 > 0 Then
                                If Mid(gstrTekst, intPos1 + 1, 1) = Chr(&H22) Then
                                    intPos2 = intPos1 + 1
                                Else
                                    intPos2 = intPos1
                                End If
                            Else

                                intPos1 = InStrRev(gstrTekst, ":")
                                If intPos1 > 0 Then
                                    If Mid(gstrTekst, intPos1 + 1, 1) = Chr(&H22) Then
                                        intPos2 = intPos1 + 1
                                    Else
                                        intPos2 = intPos1
                                    End If
                                Else
                                    ' 0 means no break, and ReciSve then waits for more input.
                                    intPos2 = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Presek = intPos2
    End Function


    ''' <summary>
    ''' Returns the argument without leading and trailing spaces and leaves strPolazni itself
    ''' unchanged.
    ''' </summary>
    Public Function Proba(ByRef strPolazni As String) As String


        ' Брисање белина са обе стране
        Proba = Trim(strPolazni)
    End Function

    Private Sub PripremiTekst(ByRef strTekst As String, ByRef intNacin As Short)

        ' Two parallel arrays, both 1-based over the padded text: arstrObrada holds each
        ' character, possibly replaced, and sintPozicija holds its TipSlova class.
        Dim sintPozicija() As Short
        Dim arstrObrada() As String
        Dim bolSpace As Boolean
        Dim bolLevNavodnik As Boolean
        Dim bolDesniNavodnik As Boolean
        Dim bolPreskoci As Boolean
        Dim intLUK, intJ, intI As Short
        Dim strReadable, strNoNumbers As String
        Dim strI, strNotSpace As String
        Dim strText1 As String

        strText1 = ""

        ' Провера регистрације
        If ReciZ1() = False Then
            strTekst = "ID programa za registraciju je " & gstrIdeja2
        End If

        ' Group 1 decides which characters count as letters; every other character is sorted by
        ' the lists below.
        strReadable = marudtGrupa(1).strNiz
        strNoNumbers = ".,:-`=[];'/~!@#$%^&*()_+{}<>?"""
        ' The "..." marker is in the separator list, so it is isolated like the other sentence
        ' marks.
        strNotSpace = ".,?!:;" & Chr(EM_SCROLLCARET)

        ' Одбацивање поновљених слова
        UkloniPonavljanja(strTekst)

        intLUK = Len(strTekst)

        ' Kontrola praznog teksta
        '-------------------------------------------------
        If intLUK = 0 And (intNacin <> 34) Then
            ' Empty text outside mode 34 becomes the BlankText symbol. Empty text in mode 34 and
            ' single characters take the next branch and return lowercased, without
            ' classification.
            strTekst = garstrSimboli(simboli.BlankText)
            Exit Sub
        ElseIf Len(strTekst) < 2 Then
            strTekst = LCase(strTekst)
            Exit Sub

        End If


        ' Turning "..." into one marker character before classifying keeps the three dots from
        ' being treated as three separate periods.
        strTekst = Replace(strTekst, "...", Chr(EM_SCROLLCARET))

        ' Two spaces on each side let the second pass read intI - 1, intI + 1 and intI + 2 for
        ' every position from 3 to intLUK - 2.
        strTekst = "  " & strTekst & "  "

        ' Разврставање знакова
        intLUK = Len(strTekst)
        ReDim arstrObrada(intLUK)
        ReDim sintPozicija(intLUK)

        For intI = 1 To intLUK
            strI = Mid(strTekst, intI, 1)
            ' The order of tests decides each class. "." is taken as Tacka before the separator
            ' list, so separator covers , ? ! : ; and the marker. "-" is taken before the
            ' punctuation list that also contains it. "0" becomes Nula and other digits Cifra, and
            ' letters are matched in lowercase against group 1.
            If InStr(" ", strI) > 0 Then
                ' Blanko
                intJ = TipSlova.Razmak
            ElseIf InStr(strReadable, LCase(strI)) > 0 Then
                ' Slovo
                intJ = TipSlova.Slovo
            ElseIf InStr("-", strI) > 0 Then
                intJ = TipSlova.crtica
            ElseIf InStr(".", strI) > 0 Then
                intJ = TipSlova.Tacka
            ElseIf InStr(strNotSpace, strI) > 0 Then
                intJ = TipSlova.separator
            ElseIf InStr(strNoNumbers, strI) > 0 Then
                ' Ostali znaci
                intJ = TipSlova.Interpunkcija
            ElseIf InStr("0", strI) > 0 Then
                intJ = TipSlova.Nula
            ElseIf IsNumeric(strI) Then
                intJ = TipSlova.Cifra
            Else
                intJ = TipSlova.Nepoznato
            End If

            arstrObrada(intI) = strI
            sintPozicija(intI) = intJ
        Next intI

        ' The second pass decides, for each character, whether to add a space after it, wrap it in
        ' " ' " marks, or drop it. The marks make punctuation its own space-delimited token, so
        ' BrojUTekst and RecUSlova see "12" and "." apart; Interpunkcija removes the marks
        ' afterwards.
        For intI = 3 To intLUK - 2
            bolSpace = False
            bolLevNavodnik = False
            bolDesniNavodnik = False
            bolPreskoci = False
            Select Case sintPozicija(intI)
                Case TipSlova.Slovo
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Slovo
                            ' A lowercase or caseless letter followed by an uppercase one gets a
                            ' space, so "imeFajla" splits into two words; this test must run
                            ' before the final LCase.
                            If InStr(arstrObrada(intI), LCase(arstrObrada(intI))) <> 0 _
                                        AndAlso InStr(arstrObrada(intI + 1), UCase(arstrObrada(intI + 1))) <> 0 Then
                                bolSpace = True
                                sintPozicija(intI) = TipSlova.Razmak
                            End If
                        ' A letter directly before a digit or a hyphen is separated from it, so
                        ' "a1" becomes "a 1".
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.crtica
                            bolSpace = True
                            sintPozicija(intI) = TipSlova.Razmak
                        Case Else
                    End Select

                Case TipSlova.Cifra, TipSlova.Nula
                    ' A digit stays joined to following digits and spaces, gets a closing mark
                    ' before "." or a separator, and gets a space before anything else.
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Razmak, TipSlova.Cifra, TipSlova.Nula
                            ' Ostaju u istoj grupi.
                        Case TipSlova.Tacka, TipSlova.separator
                            bolDesniNavodnik = True
                        Case Else
                            bolSpace = True
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select


                Case TipSlova.Tacka
                    ' A period after a letter or digit is wrapped in marks; any other period
                    ' becomes a space.
                    Select Case sintPozicija(intI - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            bolLevNavodnik = True
                            bolDesniNavodnik = True
                        Case Else
                            arstrObrada(intI) = " "
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.crtica
                    ' A hyphen is kept and followed by a space.
                    bolSpace = True

                Case TipSlova.separator
                    Select Case sintPozicija(intI - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            bolLevNavodnik = True
                            bolDesniNavodnik = True
                        Case Else
                            arstrObrada(intI) = " "
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.Razmak
                    ' Blanko
                    Select Case sintPozicija(intI + 1)
                        ' A space is dropped when it comes before another space, before a
                        ' separator, or before a period that is followed by a space. It takes the
                        ' previous character's class, so the next character is compared with the
                        ' real preceding one; "a ." gives "a ' . ' ".
                        Case TipSlova.Razmak
                            bolPreskoci = True
                            sintPozicija(intI) = sintPozicija(intI - 1)

                        Case TipSlova.Tacka
                            Select Case sintPozicija(intI + 2)
                                Case TipSlova.Razmak
                                    bolPreskoci = True
                                    sintPozicija(intI) = sintPozicija(intI - 1)
                            End Select

                        Case TipSlova.separator
                            bolPreskoci = True
                            sintPozicija(intI) = sintPozicija(intI - 1)

                    End Select
                ' Other punctuation is kept between marks so that it forms its own token.
                Case TipSlova.Interpunkcija
                    bolLevNavodnik = True
                    bolDesniNavodnik = True

                ' Characters of no known class become spaces.
                Case TipSlova.Nepoznato
                    arstrObrada(intI) = " "
                    sintPozicija(intI) = TipSlova.Razmak

                Case Else
            End Select

            If bolLevNavodnik Then strText1 &= " ' "


            If Not (bolPreskoci) Then strText1 &= arstrObrada(intI)

            If bolSpace Then strText1 &= " "

            If bolDesniNavodnik Then strText1 &= " ' "

        Next intI
        ' Lowercasing happens last, which keeps the case test above working and hands only
        ' lowercase text to later stages.
        strText1 = LCase(strText1)
        strTekst = strText1

    End Sub

#Region "PUBLIC TEXT OBRADA"

    Public Function ReciSve(ByRef strTekst As String, ByRef intAkcija As Short) As String
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Прикупљање текста и обрада по реченицама.
        '
        ' Аргументи процедуре:
        '       Улазни: strTekst - текст
        '               intAkcija - 0 обрада до прекида, 1 брисање бафера,
        '                           2 обрада целог бафера
        '       Повратна вредност: обрађени текст
        ' ---------------------------------------------------

        Dim strPrewrite As String
        Dim intPrekid As Integer
        ' These Static counters keep state between calls on the object: intEnterPress counts calls
        ' without a processed piece, and intPrelomiRec remembers a word broken by a trailing
        ' hyphen.
        Static intEnterPress As Short
        Static intPrelomiRec As Short

        ReciSve = ""
        strPrewrite = ""

        ' An empty chunk turns the call into a flush; because intAkcija is ByRef, a caller's
        ' variable also becomes 2.
        If Len(strTekst) = 0 Then
            intAkcija = 2
        End If

        ' A chunk that continues a word broken by a hyphen is appended without a space.
        If intPrelomiRec > 0 Then
            gstrTekst &= strTekst
        Else
            gstrTekst &= " " & strTekst
        End If

        Dim intReplace As Integer

        ' A trailing hyphen is removed and remembered so the next chunk joins the word; "pro-"
        ' followed by "gram" gives "program".
        If Right(gstrTekst, 1) = "-" Then
            intReplace = 1
            gstrTekst = stringChopRight(gstrTekst, intReplace)
            intPrelomiRec = 1
        Else
            intPrelomiRec = 0
        End If

        ' Counts calls since the last processed piece.
        intEnterPress += 1
        Select Case intAkcija
            Case 0
                ' Тражење прекида у оквиру текста.
                intPrekid = Presek()
                ' Processes the buffer up to the break and keeps the rest. With no break, the
                ' sixth call in a row flushes the whole buffer anyway.
                If intPrekid > 0 Then
                    strPrewrite = Left(gstrTekst, intPrekid)
                    gstrTekst = stringChopLeft(gstrTekst, intPrekid)
                    ' Every piece in this method is processed in mode 34, the mode in which
                    ' Interpunkcija restores "..." as ".".
                    strPrewrite = ObradaTeksta(strPrewrite, 34)
                    intEnterPress = 0
                Else
                    If intEnterPress > 5 Then
                        strPrewrite = gstrTekst
                        gstrTekst = ""
                        intPrelomiRec = 1
                        strPrewrite = ObradaTeksta(strPrewrite, 34)
                        intEnterPress = 0
                    Else
                        strPrewrite = ""
                    End If
                End If

            Case 1
                ' Clearing also sets the join flag, so the next chunk is appended without a
                ' leading space.
                gstrTekst = ""
                intPrelomiRec = 1

                strPrewrite = ""
                intEnterPress = 0

            Case 2  ' Текст из бафера за говор.
                strPrewrite = gstrTekst
                gstrTekst = ""
                intPrelomiRec = 1

                strPrewrite = ObradaTeksta(strPrewrite, 34)
                intEnterPress = 0
        End Select
        ReciSve = strPrewrite

    End Function

    Public Function ObradaTeksta(ByRef strTekst As String, ByRef intNacin As Short) As String
        '----------------------------------------------------------------------
        '  Сврха: Преводи текст у говорни текст
        '  Улаз:
        '       strTekst - текст
        '       intNacin - начин обраде текста
        '----------------------------------------------------------------------

        ' Провера регистрације
        If ReciZ1() = False Then
            ObradaTeksta = "ID programa za registraciju je " & gstrIdeja2
        End If

        ' Without the language data (gintError other than 0 and 20) the result is empty.
        If gintError <> 0 And gintError <> 20 Then Return ""

        ' When ObradaZvukom returns True, the pipeline is skipped and the result is empty.
        If ObradaZvukom(strTekst, intNacin) = True Then
            ObradaTeksta = ""
        Else
            ' Mode 12 first replaces position words next to numbers with their symbols.
            If intNacin = 12 Then
                strTekst = ObradaPozicije(strTekst)
            End If


            ' Stage order matters. The prefilter maps characters into the group 1 letters before
            ' classification. Numbers become words before RecUSlova, which would otherwise spell a
            ' digit token out as a word without vowels. Pronunciation rules run after the direct
            ' replacements, so replaced text is respelled too.
            Filtriranje(strTekst)

            PripremiTekst(strTekst, intNacin)

            ' обрада бројева
            BrojUTekst(strTekst)

            RecUSlova(strTekst)

            IzvrsiDirektneZamene(strTekst)

            PripremiIzgovor(strTekst)

            Interpunkcija(strTekst, intNacin)


            BiseraZastoj(strTekst, intNacin)

            ' Every stage works on the ByRef argument, so a caller that passes a variable sees it
            ' changed as well.
            ObradaTeksta = strTekst

        End If
    End Function

#End Region


#Region "FILE INPUT"

    Private Sub PripremiTekstZaFajl(ByRef strTekst As String, ByRef intNacin As Short)
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Припрема текста за излазни фајл
        '
        ' Аргументи процедуре:
        '       Улаз/Излаз: strTekst – текст
        ' ---------------------------------------------------

        Dim sintPozicija() As Short
        Dim arstrObrada() As String
        Dim bolSpace As Boolean
        Dim bolLevNavodnik As Boolean
        Dim bolDesniNavodnik As Boolean
        Dim bolPreskoci As Boolean
        Dim intLUK As Short
        Dim intJ As Short
        Dim intI As Short
        Dim strReadable As String
        Dim strNoNumbers As String
        Dim strI As String
        Dim strNotSpace As String
        Dim strText1 As String


        ' --------------------------------------------------
        strText1 = ""

        strReadable = marudtGrupa(1).strNiz
        strNoNumbers = ".,:-`=[];'/~!@#$%^&*()_+{}<>?"""
        ' This separator list lacks the "..." marker, and there is no empty-text check.
        ' Punctuation from strNoNumbers becomes a space here rather than a marked token.
        strNotSpace = ".,?!:;"

        ' Одбацивање поновљених слова
        UkloniPonavljanja(strTekst)

        strTekst = Replace(strTekst, "...", Chr(EM_SCROLLCARET))
        strTekst = "  " & strTekst & "  "
        intLUK = Len(strTekst)

        ' Разврставање знакова
        ReDim arstrObrada(intLUK)
        ReDim sintPozicija(intLUK)
        For intI = 1 To intLUK
            strI = Mid(strTekst, intI, 1)
            If InStr(" ", strI) > 0 Then
                ' Set position on all blanco-chars
                intJ = TipSlova.Razmak
            ElseIf InStr(strReadable, LCase(strI)) > 0 Then
                ' Slovo
                intJ = TipSlova.Slovo
            ElseIf InStr("-", strI) > 0 Then
                intJ = TipSlova.crtica
            ElseIf InStr(".", strI) > 0 Then
                intJ = TipSlova.Tacka
            ElseIf InStr(strNotSpace, strI) > 0 Then
                intJ = TipSlova.separator
            ElseIf InStr(strNoNumbers, strI) > 0 Then
                ' Sve ostalo sto se ne cita
                strI = " "
                intJ = TipSlova.Razmak
            ElseIf InStr("0", strI) > 0 Then
                intJ = TipSlova.Nula
            ElseIf IsNumeric(strI) Then
                intJ = TipSlova.Cifra
            Else
                intJ = TipSlova.Nepoznato
            End If

            arstrObrada(intI) = strI
            sintPozicija(intI) = intJ
        Next intI

        For intI = 3 To intLUK - 2
            bolSpace = False
            bolLevNavodnik = False
            bolDesniNavodnik = False
            bolPreskoci = False
            Select Case sintPozicija(intI)
                Case TipSlova.Slovo
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Slovo
                            If InStr(arstrObrada(intI), LCase(arstrObrada(intI))) <> 0 _
                                        AndAlso InStr(arstrObrada(intI + 1), UCase(arstrObrada(intI + 1))) <> 0 Then
                                bolSpace = True
                                sintPozicija(intI) = TipSlova.Razmak
                            End If
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.crtica
                            bolSpace = True
                            sintPozicija(intI) = TipSlova.Razmak
                        Case Else
                    End Select

                Case TipSlova.Cifra, TipSlova.Nula
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Razmak, TipSlova.Cifra, TipSlova.Nula
                            ' Ostaju u istoj grupi.
                        Case TipSlova.Tacka, TipSlova.separator
                            bolDesniNavodnik = True
                        Case Else
                            bolSpace = True
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.Tacka
                    Select Case sintPozicija(intI - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            ' A period between a letter or digit and a non-space is replaced by
                            ' the MidwordPeriodText symbol with spaces around it, after "tsch" in
                            ' that symbol is rewritten; a period followed by a space is marked as
                            ' in PripremiTekst.
                            Select Case sintPozicija(intI + 1)
                                Case TipSlova.Razmak
                                    bolLevNavodnik = True
                                    bolDesniNavodnik = True
                                Case Else
                                    arstrObrada(intI) = " " & Replace(garstrSimboli(simboli.MidwordPeriodText), "tsch", "č") & " "
                                    sintPozicija(intI) = TipSlova.Razmak
                            End Select
                        Case Else
                            arstrObrada(intI) = " "
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.crtica
                    ' A hyphen before a digit, or before a period followed by a digit, becomes the
                    ' NumericNegatorText symbol, so "-5" and "-.5" are both covered; before a
                    ' letter the hyphen is kept with a space after it.
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Cifra, TipSlova.Nula
                            arstrObrada(intI) = garstrSimboli(simboli.NumericNegatorText) & " "
                        Case TipSlova.Tacka
                            Select Case sintPozicija(intI + 2)
                                Case TipSlova.Cifra, TipSlova.Nula
                                    arstrObrada(intI) = garstrSimboli(simboli.NumericNegatorText) & " "
                            End Select
                        Case TipSlova.Slovo
                            bolSpace = True
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.separator
                    Select Case sintPozicija(intI - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            bolLevNavodnik = True
                            bolDesniNavodnik = True
                        Case Else
                            arstrObrada(intI) = " "
                            sintPozicija(intI) = TipSlova.Razmak
                    End Select

                Case TipSlova.Razmak
                    Select Case sintPozicija(intI + 1)
                        Case TipSlova.Razmak
                            bolPreskoci = True
                            sintPozicija(intI) = sintPozicija(intI - 1)
                        Case TipSlova.Tacka
                            Select Case sintPozicija(intI + 2)
                                Case TipSlova.Razmak
                                    bolPreskoci = True
                                    sintPozicija(intI) = sintPozicija(intI - 1)
                            End Select
                        Case TipSlova.separator
                            bolPreskoci = True
                            sintPozicija(intI) = sintPozicija(intI - 1)

                    End Select

                Case TipSlova.Interpunkcija
                    bolLevNavodnik = True
                    bolDesniNavodnik = True

                Case TipSlova.Nepoznato
                    arstrObrada(intI) = " "
                    sintPozicija(intI) = TipSlova.Razmak

                Case Else
            End Select

            If bolLevNavodnik Then strText1 &= " ' "

            If Not (bolPreskoci) Then strText1 &= arstrObrada(intI)

            If bolSpace Then strText1 &= " "

            If bolDesniNavodnik Then strText1 &= " ' "

        Next intI
        strText1 = LCase(strText1)
        strTekst = strText1

    End Sub

    Public Function ReciSveZaFajl(ByRef strTekst As String, ByRef intAkcija As Short) As String
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Прикупљање текста и обрада по реченицама за излазни фајл.
        '
        ' Аргументи процедуре:
        '       Улазни: strTekst - текст
        '               intAkcija - 0 обрада до прекида, 1 брисање бафера,
        '                           2 обрада целог бафера
        '       Повратна вредност: обрађени текст
        ' ---------------------------------------------------

        Dim strPrewrite As String
        Dim intPrekid As Integer
        ' The buffering is the same as in ReciSve, but pieces go to ObradaTekstaZaFajl. These
        ' Static counters belong to this method alone, while gstrTekst is shared with ReciSve.
        Static intEnterPress As Short
        Static intPrelomiRec As Short

        ReciSveZaFajl = ""
        strPrewrite = ""

        If Len(strTekst) = 0 Then
            intAkcija = 2
        End If

        If intPrelomiRec > 0 Then
            gstrTekst &= strTekst ' Наставак преломљене речи
        Else
            gstrTekst &= " " & strTekst ' Додато ново
        End If

        Dim intReplace As Integer

        If Right(gstrTekst, 1) = "-" Then
            intReplace = 1
            gstrTekst = stringChopRight(gstrTekst, intReplace)
            intPrelomiRec = 1
        Else
            intPrelomiRec = 0
        End If

        intEnterPress += 1
        Select Case intAkcija
            Case 0
                ' Тражење прекида у оквиру текста.
                intPrekid = Presek()
                If intPrekid > 0 Then
                    strPrewrite = Left(gstrTekst, intPrekid)
                    gstrTekst = stringChopLeft(gstrTekst, intPrekid)
                    strPrewrite = ObradaTekstaZaFajl(strPrewrite, 34)
                    intEnterPress = 0
                Else
                    If intEnterPress > 5 Then
                        strPrewrite = gstrTekst
                        gstrTekst = ""
                        intPrelomiRec = 1
                        strPrewrite = ObradaTekstaZaFajl(strPrewrite, 34)
                        intEnterPress = 0
                    Else
                        strPrewrite = ""
                    End If
                End If

            Case 1
                gstrTekst = ""
                intPrelomiRec = 1

                strPrewrite = ""
                intEnterPress = 0

            Case 2  ' Текст из бафера за говор.
                strPrewrite = gstrTekst
                gstrTekst = ""
                intPrelomiRec = 1

                strPrewrite = ObradaTekstaZaFajl(strPrewrite, 34)
                intEnterPress = 0
        End Select
        ReciSveZaFajl = strPrewrite

    End Function

    Public Function ObradaTekstaZaFajl(ByRef strTekst As String, ByRef intNacin As Short) As String
        '----------------------------------------------------------------------
        '  Сврха: Преводи текст у говорни текст за излазни фајл
        '  Улаз:
        '       strTekst - текст
        '       intNacin - начин обраде текста
        '----------------------------------------------------------------------

        If gintError > 0 Then
            ' Unlike ObradaTeksta, status 20 also stops processing here.
            ObradaTekstaZaFajl = ""
            Exit Function
        End If
        ' Runs the same stages as ObradaTeksta, but with PripremiTekstZaFajl and without the
        ' ObradaZvukom and mode 12 steps.
        Filtriranje(strTekst)

        PripremiTekstZaFajl(strTekst, intNacin)

        BrojUTekst(strTekst)
        RecUSlova(strTekst)
        IzvrsiDirektneZamene(strTekst)

        PripremiIzgovor(strTekst)

        Interpunkcija(strTekst, intNacin)

        BiseraZastoj(strTekst, intNacin)

        ObradaTekstaZaFajl = strTekst
    End Function

#End Region

#End Region


#Region "OUTPUT"

    ''' <summary>
    ''' Adds a space before each of . , ? ! when a space follows it, making the mark a separate
    ''' token. "Da, ne." becomes "Da , ne.", and a final mark with no space after it stays attached.
    ''' </summary>
    Public Function EloqZastoj(ByRef strTekst As String) As String
        strTekst = Replace(strTekst, ". ", " . ")
        strTekst = Replace(strTekst, ", ", " , ")
        strTekst = Replace(strTekst, "? ", " ? ")
        strTekst = Replace(strTekst, "! ", " ! ")

        EloqZastoj = strTekst
    End Function

    Function FisPage(ByRef hwnd As Integer, ByRef lngTemp As Integer) As Integer
        Dim intMaxPage As Short
        Dim intStrana As Short
        Dim lngStart As Integer
        Dim lngKraj As Integer
        Dim intLines As Integer
        Dim intLineLength As Integer
        Dim lngStartActive As Integer
        Dim lngEndActive As Integer
        Dim lngLinija As Integer

        ' Strane od po 2000 znakova

        SendMessage1(hwnd, EM_GETSEL, lngStartActive, lngEndActive)

        ' Works in pages of 2000 characters, with lngStartActive taken as the selection start. The
        ' text length is the start of the last line, from EM_LINEINDEX, plus that line's length,
        ' from EM_LINELENGTH.
        lngLinija = SendMessage0(hwnd, EM_LINEFROMCHAR, lngStartActive, 0) + 1
        intLines = SendMessage0(hwnd, EM_GETLINECOUNT, 0, 0)
        lngStart = SendMessage0(hwnd, EM_LINEINDEX, intLines - 1, 0)
        intLineLength = SendMessage0(hwnd, EM_LINELENGTH, lngStart, 0)
        lngKraj = lngStart + intLineLength
        ' Assigning the quotient to a Short rounds it, so the next line raises it to the ceiling
        ' when rounding went down. For example, 4500 / 2000 = 2.25 rounds to 2, which is below
        ' 2.25, giving 3 pages; 7000 / 2000 = 3.5 rounds to 4 and stays.
        intMaxPage = lngKraj / 2000
        If intMaxPage < lngKraj / 2000 Then intMaxPage = intMaxPage + 1

        ' The current page is the ceiling of (selection start + 1) / 2000 found the same way, so
        ' characters 0 to 1999 are page 1 and character 2000 starts page 2.
        intStrana = (lngStartActive + 1) / 2000
        If intStrana < (lngStartActive + 1) / 2000 Then intStrana = intStrana + 1

        ' A lngTemp of 0 returns the current page. Any other value moves the caret to the start of
        ' that page and scrolls it into view, and the function then returns 0. The page is clamped
        ' to 1 through the last page, and the clamped value is written back to the caller's
        ' lngTemp.
        If lngTemp = 0 Then
            FisPage = intStrana
        Else

            If lngTemp < 0 Then lngTemp = 1
            If lngTemp > intMaxPage Then lngTemp = intMaxPage
            lngStartActive = (lngTemp - 1) * 2000
            lngEndActive = lngStartActive
            SendMessage0(hwnd, EM_SETSEL, lngStartActive, lngEndActive)
            SendMessage0(hwnd, EM_SCROLLCARET, 0, 0)
        End If

    End Function
#End Region


    ' ----------------------------------------------
    ' Pomoć za debagovanje
    Private Sub DDebug(ByRef strText As String, Optional ByRef strNajava As String = "")
        ' Collects debug lines in gstrDDebug, each on its own line, with an optional heading line
        ' before the text.
        If strNajava <> "" Then gstrDDebug &= vbCrLf & strNajava
        gstrDDebug &= vbCrLf & strText
    End Sub

    Private Sub Class_Terminate_Renamed()

    End Sub
#End Region


#Region "SUBLEVEL PROCEDURES DEFINITION"
#Region "FIRST LEVEL PROCEDURES DEFINITION"

    Private Sub J01ProcitajBrojeve()
        Dim strTekst As String
        Dim intJ As Short
        Dim intK As Short

        strTekst = mstrGlasSettings
        Dim strJezik As String
        ' The language name from languages.ini selects the section "numbers" plus that name in
        ' numbers.ini.
        strJezik = IniProcitajString(strTekst, "settings", "glaslanguage")
        strTekst = mstrNumbersPut
        Dim strKljuc As String
        strKljuc = "numbers" & strJezik

        ' Формирање структуре за уписивање броја
        ReDim mudtBrojdef.arudtSveDesetice(mintBrojDesetica)
        ' Every row gets ten slots before reading, so BrojUTekst can index 0 to 9 in each row.
        For intJ = Broj.Cifre To Broj.Milijarde
            ReDim mudtBrojdef.arudtSveDesetice(intJ).arstrDefinicije(9)
        Next intJ

        For intJ = Broj.Cifre To Broj.Milijarde

            ' Keys run from d01 to d07, one per Broj row, each holding ten "|"-separated words for
            ' digit values 0 to 9; StringSegment is asked for fields 1 to 10.
            strKljuc = "d0" & VB6.Format(intJ)
            strTekst = IniProcitajString(mstrNumbersPut, "numbers" & strJezik, strKljuc)
            For intK = 0 To 9
                mudtBrojdef.arudtSveDesetice(intJ).arstrDefinicije(intK) = StringSegment(strTekst, "|", intK + 1)
            Next intK
        Next intJ
    End Sub


    ' Учитавање тастатура

    Private Sub J02ProcitajTastature()
        Dim strTekst As String
        Dim strLinija As String
        Dim arstrTekst() As String
        Dim arstrTastatura() As String
        Dim intUB As Short
        Dim intI As Short

        Dim strSePodeli As String

        strTekst = mstrKeyboardsPut

        ' Fields on each keyboard line are separated by this character.
        strSePodeli = Chr(&HA7)
        ' Читање и обрада
        strTekst = ProcitajBinarno(strTekst, True)
        arstrTekst = Split(strTekst, vbCrLf)

        intUB = UBound(arstrTekst)
        mint1BrojTastatura = intUB
        ' With a single line the array is not allocated and the loop below does not run.
        If mint1BrojTastatura > 0 Then ReDim marudtTastature1(mint1BrojTastatura)
        For intI = 1 To mint1BrojTastatura
            strLinija = arstrTekst(intI)
            ' Each line must have at least four fields: ID, name, unshifted string and shifted
            ' string.
            arstrTastatura = Split(strLinija, strSePodeli)

            With marudtTastature1(intI)

                .lngIDTastature = Val(arstrTastatura(0))
                .strImeTastature = arstrTastatura(1)
                .strTastaturaBezShifta = arstrTastatura(2)
                .strTastaturaSaShiftom = arstrTastatura(3)
            End With
        Next intI


    End Sub


    Private Sub J03ProcitajFiltere()
        Dim intI As Short
        Dim intJ As Short
        Dim intK As Short
        Dim intFilterID As Integer
        Dim intNumberOfFilters As Short
        Dim strI As String

        Dim arstrText() As String
        Dim arstrFiltreBrojs() As String

        Dim strOneFilter As String
        Dim strOneFilterData As String      ' jedna linija podataka
        Dim arstrOneFilter() As String      ' ID-ovi filtera govornika
        Dim arstrOneLine() As String
        Dim intNumberOfFilterItems As Integer
        Dim intNumberOfFiltersData As Short

        Dim strSePodeli As String
        Dim strIsprekidanaCrta As String
        strSePodeli = Chr(&HA7)
        strIsprekidanaCrta = Chr(&HA6)

        strI = mstrGovornikSettings
        ' The speaker's "filter" key lists filter IDs separated by "|"; their order becomes the
        ' order in which Filtriranje tries the filters.
        strOneFilter = IniProcitajString(strI, "basics", "filter")
        arstrOneFilter = Split(strOneFilter, "|")
        intNumberOfFilters = UBound(arstrOneFilter) + 1
        '
        strI = mstrFiltersPut
        strOneFilterData = ProcitajBinarno(strI, True)
        arstrText = Split(strOneFilterData, vbCrLf)
        intNumberOfFiltersData = UBound(arstrText)

        If intNumberOfFilters > 0 Then
            ReDim marudtPredfilter(intNumberOfFilters)
            For intI = 1 To intNumberOfFilters
                ' Every slot gets codes 0 to 128 set to zero first, so a slot that no line in
                ' filters.dat fills matches nothing.
                ReDim marudtPredfilter(intI).arintUlaz(128)
            Next intI
        End If
        For intI = 1 To intNumberOfFilters

            For intJ = 1 To intNumberOfFiltersData
                strOneFilterData = arstrText(intJ)
                arstrOneLine = Split(strOneFilterData, strSePodeli)
                intFilterID = Val(arstrOneLine(0))

                If intFilterID = Val(arstrOneFilter(intI - 1)) Then

                    With marudtPredfilter(intI)
                        .lngID = intFilterID
                        .strIme = arstrOneLine(1)
                        strI = arstrOneLine(2)
                        ' The leading strIsprekidanaCrta makes the input codes 1-based,
                        ' matching arintUlaz.
                        strI = strIsprekidanaCrta & strI
                        arstrFiltreBrojs = Split(strI, strIsprekidanaCrta)

                        intNumberOfFilterItems = UBound(arstrFiltreBrojs)
                        For intK = 1 To intNumberOfFilterItems
                            ' The text codes are converted to Short on assignment, and one line
                            ' may hold at most 128 codes.
                            .arintUlaz(intK) = arstrFiltreBrojs(intK)
                        Next intK
                        ' Field 3 holds the outputs in three-character slots, in the same order as
                        ' the codes.
                        strI = arstrOneLine(3)
                        .strIzlaz = strI
                    End With

                End If
            Next intJ
        Next intI
        mint1BrojPredfiltera = intNumberOfFilters
    End Sub
    ' Групе слова
    Private Sub J04ProcitajGrupe()
        Dim strTekst As String
        Dim intI, intUB As Short
        Dim arstrTekst() As String
        Dim arstrLin() As String
        Dim strIsprekidanaCrta As String

        strIsprekidanaCrta = Chr(&HA6)
        strTekst = mstrGroupsPut
        arstrTekst = Split(ProcitajBinarno(strTekst, True), vbCrLf)
        intUB = UBound(arstrTekst)
        mintBrojGrupa = intUB
        ReDim marudtGrupa(mintBrojGrupa)
        For intI = 1 To mintBrojGrupa
            strTekst = arstrTekst(intI)
            ' The fields are letter count, name and character string.
            arstrLin = Split(strTekst, strIsprekidanaCrta)

            With marudtGrupa(intI)
                .intBrojSlova = Val(arstrLin(0))
                .strIme = arstrLin(1)
                .strNiz = arstrLin(2)
            End With
        Next
    End Sub

    ' Правила:
    Private Sub J05ProcitajPravila()
        Dim arstrRules() As String
        Dim strTekst As String
        Dim intK As Short
        Dim intL As Short
        Dim intM As Short

        strTekst = mstrRulesPut
        ' Splitting on a line break followed by "<<01>>" starts each block right after a marker;
        ' the text before the first marker is element 0 and is skipped.
        arstrRules = Split(ProcitajBinarno(strTekst, True), vbCrLf & "<<01>>")

        mintBrojSlova = UBound(arstrRules)
        ReDim marudtSvaPravila1(mintBrojSlova)
        ' marintBrojPravila(k) is the rule count of block k; index 0 stays 0.
        ReDim marintBrojPravila(mintBrojSlova)
        Dim arstrOnePL() As String
        Dim strOnePL As String
        For intK = 1 To mintBrojSlova
            strOnePL = arstrRules(intK)
            ' Within a block, element 0 is the rest of the marker line and elements 1 onward are
            ' rules, one per line; a block with no rule lines keeps an unallocated rule array and
            ' a count of 0.
            arstrOnePL = Split(strOnePL, vbCrLf)

            intL = UBound(arstrOnePL)
            marintBrojPravila(intK) = intL
            If intL > 0 Then
                ReDim marudtSvaPravila1(intK).arudtPravila(intL)
                For intM = 1 To intL
                    strOnePL = arstrOnePL(intM)
                    marudtSvaPravila1(intK).arudtPravila(intM).arstrPravilo = Split(strOnePL, "|")
                Next intM
            End If
        Next intK
    End Sub

#End Region

    Private Function Recnik(ByRef strRec As String) As Short

        Dim intNext As Short
        Dim intFree As Short
        Dim intI, intJ, intT As Short
        Dim intLUK As Short
        Dim intK As Integer
        Dim intL, intM As Short
        Dim strS As String   ' Minitekst slova
        Dim strL, strW, strR, strReci() As String
        Dim arstrReci() As String

        intLUK = Len(strRec)

        ' Words longer than 16 characters are not looked up and get flags 0.
        If intLUK > 16 Then Exit Function
        If intLUK > 3 Then
            ' Longer words try the first half of start offsets plus one, while words of 1 to 3
            ' letters try every offset. A 7-letter word tries offsets 0 to 3, since Int(7 / 2) + 1
            ' = 4.
            intNext = Int(intLUK / 2) + 1
        Else
            intNext = intLUK
        End If

        For intI = 1 To intNext
            strS = stringChopLeft(strRec, intI - 1)
            strL = Left(strS, 1)
            ' The first letter of the remaining text picks the block by its position in
            ' gstrNizSlova, and a letter with no block is skipped.
            intJ = InStr(gstrNizSlova, strL)
            If intJ = 0 Then Continue For
            ' Sections are scanned from the longest remaining length down to 1, so each block must
            ' have sections up to that length.
            For intL = intLUK - intI + 1 To 1 Step -1

                arstrReci = Split(garudtRecnik(intJ).arstrRSlovo(intL), vbCrLf)

                ' Entries are elements 1 to UBound - 1: element 0 is the rest of the section
                ' marker line and the last element is the text after the final line break. A
                ' result of 0 or less means an empty section.
                intFree = UBound(arstrReci) - 1     ' Број речи

                If intFree = 0 Then Continue For
                ' Entries are compared with the whole word, not with the remaining text; the start
                ' offset only selects which block and section are searched.
                For intM = 1 To intFree
                    strR = arstrReci(intM)
                    ' Издвајање речи
                    intK = InStr(strR, "=")
                    ' An entry holds the word, one position digit, "=", then "|"-separated fields.
                    ' For example, "ne1=7" gives strW "ne", intT 1 and the single field "7".
                    strW = Left(strR, intK - 2)
                    intT = Val(Mid(strR, intK - 1, 1))
                    strR = (stringChopLeft(strR, intK))
                    strReci = Split(strR, "|")
                    ' Val gives 0 for non-numeric text, so an entry whose field 0 is text is a
                    ' replacement entry. With more fields, it applies when strW first occurs in
                    ' the word at position intT, and a positive field 1 sends fields 1 to 3 to
                    ' ZamenaSegmentaReci. With one field, an identical word is replaced by the
                    ' whole text after "=", so "abc1=xyz" turns "abc" into "xyz".
                    If Val(strReci(0)) = 0 Then
                        If UBound(strReci) > 0 Then

                            ' Замена подниза у речи
                            If InStr(strRec, strW) = intT Then
                                intFree = Val(strReci(1))

                                If intFree > 0 Then
                                    intJ = Val(strReci(2))
                                    strR = strReci(3)

                                    strRec = ZamenaSegmentaReci(strRec, intFree, intJ, strR)
                                End If
                                ' Every replacement entry that applies returns 4 to RecUSlova,
                                ' whether or not a segment was changed.
                                Recnik = 4
                                Exit Function
                            End If
                        Else    'Mora bit iste duzine
                            If StrComp(strW, strRec) = 0 Then
                                Recnik = 4
                                strRec = strR
                                Exit Function
                            End If
                        End If
                    Else
                        If StrComp(strW, strRec) = 0 Then
                            ' A numeric field 0 is a flag value returned for an identical word,
                            ' which is left unchanged; RecUSlova reads the clitic bits from it.
                            Recnik = Val(strReci(0))
                            Exit Function
                        End If


                    End If

                Next intM

            Next intL
        Next intI
    End Function

#Region "KEYBOARD"

    Public Function ImeTastera(ByRef dblTaster As Double, ByRef strImeTastera As String, _
                ByRef strTastatura As String, ByRef dblVerzija As Double) As String
        ' -------------------------------------------------
        ' Сврха процедуре:
        '       Приказ имена притиснутог тастера
        '
        ' Аргументи процедуре:
        '       Улаз: dblTaster - код притиснутог тастера са модификаторима
        '               strImeTastera - име тастера
        '               strTastatura - име текуће тастатуре
        '               dblVerzija - верзија
        '       Повратна вредност:  име или знак тастера
        ' ---------------------------------------------------
        Dim bolALT As Boolean
        Dim bolCont As Boolean
        Dim bolWin As Boolean
        Dim bolSHIFT As Boolean
        Dim bolEXTENDED As Boolean
        Dim bolAltGr As Boolean
        Dim bolCapsLock As Boolean
        Dim bolNumLock As Boolean
        Dim bolScrollLock As Boolean
        Dim bolCTRLChr As Boolean
        Dim intKeyCode As Short
        Dim strTaster As String
        Dim strText0 As String

        Dim intBrojTastatura As Integer
        Dim intIDTastature As Integer
        Dim intI As Short

        Dim strBezShifta As String
        Dim strSaShiftom As String
        Dim strZavrsetak As String

        strText0 = ""
        strTaster = ""
        Select Case gintError
            Case 0, 20
            Case Else
                ImeTastera = ""
                Exit Function
        End Select

        ' Modifier bits sit at different positions for dblVerzija of 800000 and above than below;
        ' And converts the Double to an integer before masking.
        If dblVerzija >= 800000 Then
            bolALT = (dblTaster And &H101000) > 0
            bolAltGr = (dblTaster And &H500) > 0

            bolWin = (dblTaster And 3 << 24) > 0
            bolSHIFT = (dblTaster And 7 << 21) > 0
            bolEXTENDED = (dblTaster And &H20000) > 0
        Else
            bolALT = (dblTaster And &H80800) > 0
            bolAltGr = (dblTaster And &H300) > 0
            bolWin = (dblTaster And &H3 << 23) > 0
            bolSHIFT = (dblTaster And 3 << 20) > 0
            bolEXTENDED = (dblTaster And &H10000) > 0
        End If
        ' The same bit sets both bolCTRLChr and bolCont.
        bolCTRLChr = (dblTaster And &H40000000) > 0
        bolCont = (dblTaster And &H40000000) > 0
        ' The low bit of GetKeyState is the toggle state of Caps Lock, Num Lock and Scroll Lock.
        bolCapsLock = (GetKeyState(Keys.CapsLock) And 1) <> 0
        bolNumLock = (GetKeyState(Keys.NumLock) And 1) <> 0
        bolScrollLock = (GetKeyState(Keys.Scroll) And 1) <> 0

        ' The low byte is the key code that indexes the keyboard strings and the Select cases
        ' below.
        intKeyCode = CShort(dblTaster And 255)

        ' strTaster collects modifier words, and the bolAltGr bit is announced as "Control ".
        If bolALT Then strTaster = "Alt "
        If bolAltGr Then strTaster &= "Control "
        If bolSHIFT Then strTaster &= "Shift "
        If bolWin Then strTaster &= "Windows "

        ' Проналажење тастатуре
        intIDTastature = TastaturaBroj(strTastatura)
        ' The layout ID derived from the keyboard name selects a table; when no table matches,
        ' table 1 is used.
        intBrojTastatura = 1
        For intI = 1 To mint1BrojTastatura
            If intIDTastature = marudtTastature1(intI).lngIDTastature Then
                intBrojTastatura = intI
                Exit For
            End If
        Next intI

        ' Alt together with bolAltGr gives a fixed character for seven key codes, but only when
        ' the matched table is not the first one.
        If bolALT And bolAltGr Then
            ' AltGr znaci
            If intBrojTastatura > 1 Then
                Select Case intKeyCode
                    Case 16
                        strText0 = "\"
                    Case 17
                        strText0 = "|"
                    Case 33
                        strText0 = "["
                    Case 34
                        strText0 = "]"
                    Case 47
                        strText0 = "@"
                    Case 48
                        strText0 = "{"
                    Case 49
                        strText0 = "}"
                End Select
            End If
        ElseIf strTaster = "" Or strTaster = "Shift " Then

            ' This branch handles plain or Shift-only keys. Codes 14, 15 and 28 and any code above
            ' 53 give nothing here and are left to the fallbacks below. Every other code takes its
            ' character from the selected table.
            If intKeyCode = 53 And bolCTRLChr And bolNumLock Then
                strText0 = "/"
            ElseIf intKeyCode = 14 Or intKeyCode = 15 Or intKeyCode = 28 Then
                strText0 = ""
            ElseIf intKeyCode > 53 Then
                strText0 = ""
            Else
                strBezShifta = Mid(marudtTastature1(intBrojTastatura).strTastaturaBezShifta, intKeyCode, 1)
                strSaShiftom = Mid(marudtTastature1(intBrojTastatura).strTastaturaSaShiftom, intKeyCode, 1)

                ' If the unshifted character, uppercased, differs from the shifted one, the key is
                ' not a letter pair and only Shift decides. A letter pair is uppercase when Caps
                ' Lock and Shift differ, and the ending is vbCr for an uppercase letter and vbLf
                ' otherwise. Unshifted "a", shifted "A", Caps Lock on and no Shift gives "A" plus
                ' vbCr.
                If UCase(strBezShifta) <> strSaShiftom Then
                    strZavrsetak = vbLf

                    If bolSHIFT Then
                        strText0 = strSaShiftom
                    Else
                        strText0 = strBezShifta

                    End If
                ElseIf (bolCapsLock Xor bolSHIFT) Then
                    strText0 = strSaShiftom
                    strZavrsetak = vbCr
                Else
                    strText0 = strBezShifta
                    strZavrsetak = vbLf
                End If
                strText0 &= strZavrsetak
            End If

            If strText0 <> "" Then
                ImeTastera = strText0
            End If
        End If

        ' Fallbacks for keys with no character yet: keypad codes 71 to 83 without modifiers give
        ' their digit or sign, 57 gives the SpaceText symbol after any modifier words, and 58, 69
        ' and 70 clear the name the caller passed.
        If strText0 = "" Then

            Select Case intKeyCode
                Case 55
                    If bolNumLock Then
                        If bolCont Then
                            strImeTastera = ""
                        Else
                            strText0 = "*"
                        End If
                    End If
                Case 57
                    strText0 = strTaster & garstrSimboli(simboli.SpaceText)
                Case 58, 69, 70
                    strImeTastera = ""
                Case 71 To 83
                    ' Numerička tastatura
                    If strTaster = "" Then

                        Select Case intKeyCode
                            Case 71
                                strText0 = "7"
                            Case 72
                                strText0 = "8"
                            Case 73
                                strText0 = "9"
                            Case 74
                                strText0 = "-"
                            Case 75
                                strText0 = "4"
                            Case 76
                                strText0 = "5"
                            Case 77
                                strText0 = "6"
                            Case 78
                                strText0 = "+"
                            Case 79
                                strText0 = "1"
                            Case 80
                                strText0 = "2"
                            Case 81
                                strText0 = "3"
                            Case 82
                                strText0 = "0"
                            Case 83
                                strText0 = "."
                        End Select

                    End If

                Case 93
                    strText0 = "Aplications "


            End Select
        End If

        ' A character or fallback text wins; otherwise the modifier words are put before the name
        ' the caller supplied, which some cases above have cleared.
        If strText0 <> "" Then
            ImeTastera = strText0
        Else
            ImeTastera = strTaster & strImeTastera
        End If
    End Function


    ''' <summary>
    ''' The tests run in order, so a name containing both "latin" and "ril" counts as Latin, and any
    ''' name that matches nothing maps to &amp;H409.
    ''' </summary>
    Private Function TastaturaBroj(ByRef strIme As String) As Integer
        Dim strTekst As String
        Dim intIDTastature As Integer

        strTekst = LCase(strIme)
        If InStr(strTekst, "latin") > 0 Or InStr(strTekst, "croatian") > 0 Or InStr(strTekst, "hrvat") > 0 Or InStr(strTekst, "slovenian") > 0 Then
            intIDTastature = &H81A   ' Srpski (latinica)
        ElseIf InStr(strTekst, "ril") > 0 Then
            intIDTastature = &HC1A   ' Srpski (ćirilica)
        Else

            If InStr(strTekst, "fyro") > 0 Then
                intIDTastature = &H42F   ' Makedonski
            Else
                intIDTastature = &H409    ' Engleski (SAD)
            End If


        End If

        TastaturaBroj = intIDTastature
    End Function

#End Region

#Region "THIRD LEVEL PROCEDURES DEFINITION"

    Private Function ReciZ1() As Boolean
        Dim bolZ1 As Boolean
        bolZ1 = True

        ReciZ1 = bolZ1
    End Function
#End Region

#End Region


#Region "LANGUAGE SETTINGS PROCEDURE DECLARATION"
    Private Sub InicijalizacijaBiserkoSolo(ByVal strGovornik As String)

        ' ----------------------------------------------------------
        Dim strVersion As String
        Dim strSection As String
        Dim strKey As String
        Dim strText0 As String
        Dim strPath As String

        ' ------------------------------------------
        'Must be before hard encrypt
        If My.Computer.FileSystem.DirectoryExists(App_Path() & "\language defaults") Then EnkriptujTekstove()

        ' Верзија језичких подешавања
        strPath = App_Path() & "\language settings\settings.ini"
        ' The version under section Solo of settings.ini names the subfolder that must hold
        ' languages.ini.
        strSection = "Solo"
        strKey = "version"
        strVersion = IniProcitajString(strPath, strSection, strKey)

        ' Путања у којој се налазе директоријуми са језичким подешавањима
        strPath = App_Path() & "\language settings"
        ' Each check stops at the first missing item and sets its own code: 1 for the folder, then
        ' 2, 5, 6, 3, 4, 14, 15, 16, 17 and 7 for the files in the order checked. Paths after that
        ' point stay unset, which is why the constructor loads nothing for these codes.
        If Not (My.Computer.FileSystem.DirectoryExists(strPath)) Then
            gintError = 1
            Exit Sub
        End If
        mstrLSPut = strPath

        strPath = App_Path() & "\language settings\Solo\" & strVersion & "\languages.ini"

        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 2
            Exit Sub
        End If
        mstrGlasSettings = strPath

        ' Подешавања говорника
        strPath = mstrLSPut & "\languages\" & strGovornik & "\settings.ini"

        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 5
            Exit Sub
        End If
        mstrGovornikSettings = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\rules.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 6
            Exit Sub
        End If
        mstrRulesPut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\filters.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 3
            Exit Sub
        End If
        mstrFiltersPut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\keyboards.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 4
            Exit Sub
        End If
        mstrKeyboardsPut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\groups.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 14
            Exit Sub
        End If
        mstrGroupsPut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\replaces.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 15
            Exit Sub
        End If
        mstrReplacePut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\numbers.ini"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 16
            Exit Sub
        End If
        mstrNumbersPut = strPath

        strPath = mstrLSPut & "\languages\" & strGovornik & "\symbols.ini"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 17
            Exit Sub
        End If
        mstrSymbolsPut = strPath

        'dictionary
        strKey = "dictfile"
        strSection = "basics"
        ' The dictionary folder is named by "dictfile", so several speakers can share one
        ' dictionary.dat.
        strText0 = IniProcitajString(mstrGovornikSettings, strSection, strKey)

        strPath = mstrLSPut & "\languages\" & strText0 & "\dictionary.dat"
        If Not (My.Computer.FileSystem.FileExists(strPath)) Then
            gintError = 7
            Exit Sub
        End If
        mstrDictPath = strPath

        strKey = "spelling"
        strSection = "settings"
        ' Reached only when every file exists.
        gintSpelling = Val(IniProcitajString(mstrGlasSettings, strSection, strKey))

    End Sub

    Private Sub ProcitajSimbole()
        Dim intPoz As Integer
        Dim strSelectedGlas As String
        Dim strSymbols As String
        Dim strSection As String, strKey As String


        ' Читање таблице симбола
        strSection = "settings"
        strKey = "glaslanguage"
        strSelectedGlas = IniProcitajString(mstrGlasSettings, strSection, strKey)

        ' The symbols section is chosen by the same language name that selects the numbers.
        strSymbols = IniProcitajSekciju(mstrSymbolsPut, strSelectedGlas)
        ' A leading line break shifts the lines so that symbol n sits at garstrSimboli(n),
        ' matching the simboli enum; the section must have at least 18 lines.
        strSymbols = vbCrLf & strSymbols

        garstrSimboli = Split(strSymbols, vbCrLf)

        ' Издвајање вредности симбола

        For intI As Short = 1 To 18
            intPoz = InStr(garstrSimboli(intI), "=")
            If intPoz > 1 Then garstrSimboli(intI) = stringChopLeft(garstrSimboli(intI), intPoz)
        Next intI
    End Sub

    ''' <summary>
    ''' Reads a key from the basics section of the speaker settings on every call, with nothing
    ''' cached.
    ''' </summary>
    Private Function GetFisOpcija(ByRef sOpcija As String) As String
        Dim strTekst, strSection As String
        strTekst = mstrGovornikSettings
        strSection = "basics"
        GetFisOpcija = IniProcitajString(strTekst, strSection, sOpcija)
    End Function

    ''' <summary>
    ''' Writes the key back to the same file, so the next GetFisOpcija call sees the new value.
    ''' </summary>
    Private Sub SetFisOpcija(ByRef sOpcija As String, ByRef sVrednost As String)
        Dim strTekst, strSection As String
        strTekst = mstrGovornikSettings
        strSection = "basics"
        IniUpisiString(strTekst, strSection, sOpcija, sVrednost)
    End Sub

    ' ReplaceFrom and ReplaceTo
    Private Sub ProcitajDirektneZamene()
        Dim arstrTekst() As String
        Dim strTekst As String
        Dim strText As String
        Dim intUB As Integer
        Dim intI As Integer

        strTekst = mstrReplacePut
        arstrTekst = Split(ProcitajBinarno(strTekst, True), vbCrLf)
        intUB = UBound(arstrTekst)
        ReDim marstrZamenaDirektnoIz(intUB)
        ReDim marstrZamenaDirektnoU(intUB)

        For intI = 1 To intUB
            strText = arstrTekst(intI)

            ' Низ који се замењује
            marstrZamenaDirektnoIz(intI) = StringSegment(strText, "=", 1)

            ' Низ којим се замењује
            marstrZamenaDirektnoU(intI) = StringSegment(strText, "=", 2)
        Next intI
        mlngBrojZamena = intUB
    End Sub

    Private Sub IzvrsiDirektneZamene(ByRef strText As String)
        Dim intI As Integer

        ' Padding with spaces lets a pattern with a leading or trailing space match at the ends of
        ' the text, so " x " matches a lone "x" at the start. Pairs apply in file order, each on
        ' the previous result, so an earlier pair can create or destroy a match for a later one.
        strText = " " & strText & " "
        For intI = 1 To mlngBrojZamena
            strText = Replace(strText, marstrZamenaDirektnoIz(intI), marstrZamenaDirektnoU(intI))

        Next intI
        ' Removes exactly one padding character from each side.
        strText = stringChopLeft(strText, 1)
        strText = stringChopRight(strText, 1)
    End Sub

#End Region

End Class
