' Turns incoming text into a form for speech output and names keys from raw key codes, using
' language data that the constructor loads once from files under the application's "language
' settings" folder. Construction resolves the file paths and sets gintError at the first missing
' file. It then fills the group, rule, filter, number-word, dictionary, symbol and replacement
' tables that the later stages read. ReciSve and ReciSveZaFajl collect fragments in the shared
' buffer gstrTekst, cut it at sentence ends found by Presek, and pass the cut text to ObradaTeksta
' or ObradaTekstaZaFajl, which run a fixed chain of in-place string stages. ImeTastera maps key
' codes through the loaded keyboard layouts, FisPage moves an edit control's caret in pages of
' 2000 characters, and the text and key functions return an empty string for gintError values they
' reject.
Imports System.Management
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Changing ClassId, InterfaceId or EventsId breaks clients built against the old ones.
''' </summary>
<ComClass(BiseraSolo.ClassId, BiseraSolo.InterfaceId, BiseraSolo.EventsId)> Public Class BiseraSolo
    ' This GUID guarantees that resulting components are unique:
    Public Const ClassId As String = "5034035d-4e38-46c7-84f7-35d6cd62facd"
    Public Const InterfaceId As String = "11b929d1-34ae-4c74-9725-31239ab5067a"
    Public Const EventsId As String = "32c02895-06f7-488e-a637-bc3ff952714a"

    Private Const gconTestiranje As Boolean = False
    ''' <summary>
    ''' Holds text received by ReciSve or ReciSveZaFajl that has not yet been cut off and processed;
    ''' Presek reads it. Both functions append to this same buffer, so their fragments mix if
    ''' callers interleave them.
    ''' </summary>
    Private gstrTekst As String
    Private Const mintBrojSekcija As Short = 6 'broj sekcija u binarnom fajlu zaglavlja kolekcije

    Private Declare Function GetFocus Lib "user32" () As Integer

    ''' <summary>
    ''' Number of letter blocks in rules.dat, set by J05ProcitajPravila; block i holds the rules for
    ''' the i-th character of group 1's letter string.
    ''' </summary>
    Private mintBrojSlova As Short
    Private mintBrojGrupa As Short
    ''' <summary>
    ''' Rule count per letter block, indexed like marudtSvaPravila1; PripremiIzgovor loops up to
    ''' this count for the letter it is rewriting.
    ''' </summary>
    Private marintBrojPravila() As Short
    ''' <summary>
    ''' Upper bound of mudtBrojdef.arudtSveDesetice, equal to Broj.Milijarde so that indices 1 to 7
    ''' are usable.
    ''' </summary>
    Private Const mintBrojDesetica As Short = 7 '6 za menadzer, 7 za SAPI 
    Private mintBrojTastatura As Short
    Private mint1BrojTastatura As Short
    Private mintBrojPredfiltera As Short
    ''' <summary>
    ''' Number of prefilters loaded, equal to the count of ids in the speaker's "filter" setting;
    ''' Filtriranje tries filters 1 to this count in that order.
    ''' </summary>
    Private mint1BrojPredfiltera As Short
    Private Const lngVreme As Integer = 2700000
    Private Const mintDuzinaFiltera As Short = 1024
    Private Const mintDuzinaTastature As Short = 1024
    ''' <summary>
    ''' Edit-control messages sent by FisPage. The EM_SCROLLCARET value is also turned into a
    ''' character with Chr and used as a one-character placeholder for "..." in the text stages.
    ''' </summary>
    Private Const EM_GETSEL As Integer = &HB0
    Private Const EM_SETSEL As Integer = &HB1
    Private Const EM_SCROLLCARET As Integer = &HB7
    Private Const EM_GETLINECOUNT As Integer = &HBA
    Private Const EM_LINEINDEX As Integer = &HBB
    Private Const EM_LINEFROMCHAR As Integer = &HC9
    Private Const EM_LINELENGTH As Integer = &HC1 'Gets the length, in characters, of the specified line. 

    Private gstrDDebug As String
    ''' <summary>
    ''' Paths filled by InicijalizacijaBiseraSolo: mstrLSPut is the "language settings" folder and
    ''' the others point at files inside it. Paths checked after the first missing file are not
    ''' assigned.
    ''' </summary>
    Private mstrLSPut As String
    Private mstrGlasSettings As String
    Private mstrGovornikSettings As String
    Private mstrRulesPut As String
    Private mstrFiltersPut As String
    Private mstrKeyboardsPut As String
    Private mstrGroupsPut As String
    Private mstrReplacePut As String
    Private mstrNumbersPut As String
    Private mstrSymbolsPut As String
    Private mstrDictPath As String
    Private mintSpelling As Integer
    ''' <summary>
    ''' Direct replacement pairs from replaces.dat: entry n of the first array is replaced by entry
    ''' n of the second, for n from 1 to mlngBrojZamena; index 0 is unused.
    ''' </summary>
    Private marstrZamenaDirektnoIz() As String
    Private marstrZamenaDirektnoU() As String
    Private mlngBrojZamena As Integer
    Private Const conPoruka1 As String = "number "
    Private Const conPoruka2 As String = "broj "
    Private mudtZaglavlje As Zaglavlje
    Private marudtSekcija() As Sekcija
    ''' <summary>
    ''' Letter groups from groups.dat, 1-based. Group 1's strNiz is the alphabet that decides which
    ''' characters count as letters and which rule block a letter uses; numeric fields in rules name
    ''' other groups by index.
    ''' </summary>
    Private marudtGrupa() As Grupa
    Private marudtZaglavljeSlova() As Sekcija
    Private marudtSvaPravila() As PravilaSlova1
    ''' <summary>
    ''' Pronunciation rules per letter block. Each rule is a line split on "|", and PripremiIzgovor
    ''' compares fields 1 to 5 with a five-character window and writes field 6; field 0 is not read
    ''' by the matcher.
    ''' </summary>
    Private marudtSvaPravila1() As PravilaSlova1
    ''' <summary>
    ''' Number words: arudtSveDesetice is indexed by Broj, and each arstrDefinicije is indexed by a
    ''' digit from 0 to 9.
    ''' </summary>
    Private mudtBrojdef As Brojdef
    Private marudtTastature() As Tastatura
    Private marudtTastature1() As Tastatura1
    ''' <summary>
    ''' Prefilters in the priority order given by the speaker's "filter" setting, 1-based.
    ''' </summary>
    Private marudtPredfilter() As predfilter
    Private garintDict(64, 16, 2) As Short
    ''' <summary>
    ''' Dictionary blocks, 1-based, in the same order as their key characters in gstrNizSlova. In a
    ''' block, arstrRSlovo(0) holds the key text that ProcitajRecnik adds to gstrNizSlova, and
    ''' arstrRSlovo(j) holds the entries Recnik scans for a remaining word length j.
    ''' </summary>
    Private garudtRecnik() As tRecnik
    Private Enum Oblast
        Brojevi = 1
        Tastature = 2
        predfilter = 3
        Grupe = 4
        ZaglavljeSlova = 5
        Pravila = 6
    End Enum

    ''' <summary>
    ''' Indices into mudtBrojdef.arudtSveDesetice; J01ProcitajBrojeve reads each one from
    ''' numbers.ini under the key "d0" followed by its value, so d01 to d07.
    ''' </summary>
    Private Enum Broj
        Cifre = 1
        DrugaDesetica = 2
        Desetice = 3
        Stotine = 4
        Hiljade = 5
        Milioni = 6
        Milijarde = 7
    End Enum

    Private Enum JawsInformation
        GetSynthLanguages = 1
        GetActiveSynthLanguage = 2
        GetJAWSSettingsDirectory = 3
    End Enum

    Private Structure Zaglavlje
        Dim udtSekcija As Sekcija
        Dim intJezik As Short
        Dim lngInput As Integer
        Dim strKombinacijaJezika As String
    End Structure

    Private Structure Sekcija ' definise podatke o svakoj sekciji u zaglavlju binarnog fajla
        Dim lngUkupno As Integer
        Dim lngDuzina As Integer
        Dim lngStart As Integer
    End Structure

    ''' <summary>
    ''' One line of groups.dat: the first field goes through Val into intBrojSlova, the second is
    ''' the name and the third is the group's characters.
    ''' </summary>
    Private Structure Grupa ' definise grupe slova
        Dim intBrojSlova As Short
        Dim strIme As String
        Dim strNiz As String
    End Structure

    ''' <summary>
    ''' One prefilter. arintUlaz holds input character codes in slots 1 to 128, and the first 0 ends
    ''' the list. strIzlaz holds the matching outputs in three-character slots, with slot n starting
    ''' at character n*3-2.
    ''' </summary>
    Private Structure predfilter
        Dim lngID As Integer
        Dim strIme As String
        Dim arintUlaz() As Short
        Dim strIzlaz As String
    End Structure

    Private Structure PravilaSlova
        Dim arudtPravila() As Pravilo
    End Structure

    Private Structure Pravilo
        <VBFixedArray(6)> Dim arstrPravilo() As String
        Public Sub Initialize()
            ReDim arstrPravilo(6)
        End Sub
    End Structure

    Private Structure Brojdef
        Dim arudtSveDesetice() As Desetica
    End Structure

    Private Structure Desetica
        Dim arstrDefinicije() As String
    End Structure

    Private Structure Tastatura
        Dim lngIDTastature As Integer
        Dim strImeTastature As String
        <VBFixedArray(53)> Dim arlngTastaturaBezShifta() As Integer
        <VBFixedArray(53)> Dim arlngTastaturaSaShiftom() As Integer
        Public Sub Initialize()
            ReDim arlngTastaturaBezShifta(53), arlngTastaturaSaShiftom(53)
        End Sub
    End Structure

    ''' <summary>
    ''' A keyboard layout from keyboards.dat. Both strings are indexed by key number, so character n
    ''' is what key n types without or with Shift.
    ''' </summary>
    Private Structure Tastatura1
        Dim lngIDTastature As Integer
        Dim strImeTastature As String
        Dim strTastaturaBezShifta As String
        Dim strTastaturaSaShiftom As String
    End Structure

    Private Structure tRecnik
        Dim arstrRSlovo() As String
    End Structure
    Private Structure PravilaSlova1
        Dim arudtPravila() As Pravilo1
    End Structure

    Private Structure Pravilo1
        Dim arstrPravilo() As String
    End Structure
    ''' <summary>
    ''' Exposes gintError to clients; the constructor reads the language data only when it is 0 or
    ''' 20.
    ''' </summary>
    Public Function ProbaFistre() As Short
        ProbaFistre = gintError
    End Function
    Private Sub Class_Initialize_Renamed()

        ' Komponente runs first, so a missing-file code from InicijalizacijaBiseraSolo replaces
        ' its 20; the Procitaj calls read from the paths InicijalizacijaBiseraSolo sets.
        Komponente()
        InicijalizacijaBiseraSolo("BiseraSolo")
        ' For any other code the Procitaj calls are skipped and the tables stay unallocated; the
        ' text and key functions check gintError before they touch them.
        Select Case gintError
            Case 0, 20
                ProcitajJezik()
                ProcitajRecnik()
                ProcitajSimbole()
                ProcitajDirektneZamene()
        End Select

    End Sub
    ''' <summary>
    ''' Calls the shared component helpers, then checks gintIdeja3g. A value outside 100 to 102 sets
    ''' gintError to 20, which the constructor and ObradaTeksta still accept but ObradaTekstaZaFajl
    ''' and FiltrirajZaRecnik reject.
    ''' </summary>
    Private Sub Komponente()
        gstrImeKomponente = "Komplet"
        gintRedniKomponente = 0
        PostaviFirmu("Insert")
        PostaviProgram("RSCommander 1.0")
        PostaviKomponentu("BiseraSolo")
        PostaviIdeju3v(lngVreme)
        OsnovniPodaci()
        Ideja3g()
        If gintIdeja3g < 100 Or gintIdeja3g > 102 Then
            gintError = 20
        End If
    End Sub
    ''' <summary>
    ''' ComClass registration needs a public parameterless constructor, so all loading happens here,
    ''' synchronously, when a client creates the object.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Loads the language tables in a fixed sequence. J05 reads no group data itself, yet
    ''' PripremiIzgovor picks a rule block by the letter's position in group 1 from J04, so
    ''' rules.dat and groups.dat must keep the same letter order.
    ''' </summary>
    Private Sub ProcitajJezik()
        J01ProcitajBrojeve()
        J02ProcitajTastature()
        J03ProcitajFiltere()
        J04ProcitajGrupe()
        J05ProcitajPravila()
    End Sub
    ''' <summary>
    ''' Rebuilds the dictionary from scratch and clears gstrNizSlova, so a second call replaces the
    ''' data rather than extending it. The file is split on "&lt;&lt;01&gt;&gt;" into letter blocks,
    ''' and whatever precedes the first marker is dropped. Each block is split on
    ''' "&lt;&lt;02&gt;&gt;" into its key text and per-length entry lists. A file without
    ''' "&lt;&lt;01&gt;&gt;" gives an empty table and an empty gstrNizSlova, so Recnik finds
    ''' nothing.
    ''' </summary>
    Public Sub ProcitajRecnik()
        Dim saDict() As String
        Dim i As Short
        Dim strPut As String
        Dim strSlovo As String
        Dim intVelicinaSlova As Short
        gstrNizSlova = ""
        strPut = mstrDictPath
        strSlovo = ProcitajBinarno(strPut, True)
        saDict = Split(strSlovo, "<<01>>")
        intVelicinaSlova = UBound(saDict)
        ReDim garudtRecnik(intVelicinaSlova)
        For i = 1 To intVelicinaSlova
            strSlovo = saDict(i)
            garudtRecnik(i).arstrRSlovo = Split(strSlovo, "<<02>>")
            ' Position in gstrNizSlova equals block index: if blocks 1 and 2 start with "a" and
            ' "b", gstrNizSlova is "ab" and Recnik finds the block for "b" at InStr position 2.
            ' This holds while each key text is a single character once CRLF is removed.
            gstrNizSlova = gstrNizSlova & Replace(garudtRecnik(i).arstrRSlovo(0), vbCrLf, "")
        Next i
    End Sub

    ''' <summary>
    ''' Maps characters through the prefilters before any other stage. For each character the
    ''' filters are tried in priority order, and the first whose input list contains the character's
    ''' code replaces it with that filter's output slot. Characters that no filter lists pass
    ''' through unchanged.
    ''' </summary>
    Private Sub Filtriranje( _
                ByRef strTekst As String _
            )
        'okida premice za pocetnu primenu pravila
        Static intBrojPoziva As Integer
        Dim intBrojPredfiltera As Short
        Dim intDuzinaTeksta As Short
        Dim intRedniBrojUlaza As Short
        Dim strTempText As String
        Dim strKandidat As String
        Dim intRedniBrojKandidata As Short
        Dim intPozicijaKandidata As Short
        Dim intPozicijaLevaUTelu As Short
        strTempText = ""
        intBrojPoziva = intBrojPoziva + 1
        intBrojPredfiltera = mint1BrojPredfiltera
        intDuzinaTeksta = Len(strTekst)
        For intPozicijaLevaUTelu = 1 To intDuzinaTeksta
            intPozicijaKandidata = 0
            strKandidat = Mid(strTekst, intPozicijaLevaUTelu, 1)
            For intRedniBrojKandidata = 1 To intBrojPredfiltera
                For intRedniBrojUlaza = 1 To 128
                    ' A zero slot marks the end of this filter's inputs, so the scan stops there.
                    If marudtPredfilter(intRedniBrojKandidata).arintUlaz(intRedniBrojUlaza) = 0 Then
                        Exit For
                    ElseIf marudtPredfilter(intRedniBrojKandidata).arintUlaz(intRedniBrojUlaza) = AscW(strKandidat) Then
                        intPozicijaKandidata = intRedniBrojUlaza
                        Exit For
                    End If
                Next
                If intPozicijaKandidata > 0 Then
                    ' A match in slot 2 takes Mid(strIzlaz, 4, 3). Trim lets a slot padded with
                    ' spaces yield fewer than three characters, and an all-blank slot removes the
                    ' character.
                    strKandidat = Trim(Mid(marudtPredfilter(intRedniBrojKandidata).strIzlaz, intPozicijaKandidata * 3 - 2, 3))
                    Exit For
                End If
            Next
            strTempText = strTempText & strKandidat
        Next
        strTekst = strTempText
    End Sub
    ''' <summary>
    ''' Runs only the prefilter stage. strTekst is ByRef, so the caller's string is changed as well
    ''' as returned. Any gintError above 0, including 20, gives "" and leaves the string untouched.
    ''' </summary>
    Public Function FiltrirajZaRecnik(ByRef strTekst As String) As String
        If gintError > 0 Then
            FiltrirajZaRecnik = ""
            Exit Function
        End If
        Filtriranje(strTekst)
        FiltrirajZaRecnik = strTekst
    End Function

    ''' <summary>
    ''' Shortens runs of a repeated non-digit character to three, so "!!!!!" becomes "!!!" while
    ''' "11111" stays whole.
    ''' </summary>
    Private Sub UkloniPonavljanja(ByRef strTekst As String)
        Dim intDuzinaTeksta As Short
        Dim intPozicijaTeksta As Short
        Dim strTempText As String
        Dim strSlovo As String
        Dim strNoviTekst As String
        strTempText = ""
        strNoviTekst = ""
        intDuzinaTeksta = Len(strTekst)
        For intPozicijaTeksta = 1 To intDuzinaTeksta
            strSlovo = Mid(strTekst, intPozicijaTeksta, 1)
            ' strTempText holds the current run. It grows only while the same non-digit character
            ' repeats; a digit or a different character starts a new run.
            If Not IsNumeric(strSlovo) And InStr(strTempText, strSlovo) > 0 Then
                strTempText = strTempText & strSlovo
            Else
                strTempText = strSlovo
            End If
            ' Characters past the third of a run are dropped.
            If Len(strTempText) <= 3 Then
                strNoviTekst = strNoviTekst & strSlovo
            End If
        Next intPozicijaTeksta
        strTekst = strNoviTekst
    End Sub

    ''' <summary>
    ''' Splits an unknown word at one syllable boundary by inserting a space. The word is cut after
    ''' each character listed in "Syllable separators". The syllable count then picks which fields
    ''' of the "|"-separated "Syllable string" to try, and the first nonzero one gives the syllable
    ''' that starts the new part.
    ''' </summary>
    Private Sub GlobalnaObradaReci(ByRef strRec As String)
        Dim strSlog As String
        Dim strTemp As String
        Dim strSeparatori As String
        Dim intDuzina As Short
        Dim intPozicija As Integer
        Dim strKarakter As String
        Dim strOstatak As String
        Dim arstrSimbolSeparatora() As String
        Dim intBrojSlogova As Short
        Dim intIzabraniSeparator As Short
        Dim arstrSlogovi() As String
        strTemp = ""
        strOstatak = ""
        Select Case strRec
            Case ""
            Case Else
                ' Both settings are read from [basics] of the speaker's settings.ini on every
                ' call. "Syllable string" needs at least twelve fields, since indices up to 11 are
                ' read.
                strSeparatori = IniProcitajString(mstrGovornikSettings, "basics", "Syllable separators")
                strSlog = IniProcitajString(mstrGovornikSettings, "basics", "Syllable string")
                arstrSimbolSeparatora = Split(strSlog, "|")
                intDuzina = Len(strRec)
                ReDim arstrSlogovi(intDuzina)
                For intPozicija = 1 To intDuzina
                    strKarakter = Mid(strRec, intPozicija, 1)
                    strTemp = strTemp & strKarakter
                    If InStr(strSeparatori, strKarakter) > 0 Then
                        intBrojSlogova = intBrojSlogova + 1
                        arstrSlogovi(intBrojSlogova) = strTemp
                        strTemp = ""
                        ' strOstatak ends up as the text after the last separator and is appended
                        ' to the last syllable below; strTemp, which holds the same tail, is not
                        ' used.
                        strOstatak = stringChopLeft(strRec, intPozicija)
                    End If
                Next intPozicija
                ' With no separator the word is a single syllable and is left as it is.
                If intBrojSlogova = 0 Then intBrojSlogova = 1
                arstrSlogovi(intBrojSlogova) = arstrSlogovi(intBrojSlogova) & strOstatak
                ReDim Preserve arstrSlogovi(intBrojSlogova)
                Select Case intBrojSlogova
                    Case 1
                        Exit Sub
                    Case 2
                        intIzabraniSeparator = Val(arstrSimbolSeparatora(1))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(3))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(6))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(9))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(2))
                    Case 3
                        intIzabraniSeparator = Val(arstrSimbolSeparatora(4))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(6))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(9))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(5))
                    Case 4
                        intIzabraniSeparator = Val(arstrSimbolSeparatora(7))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(9))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(8))
                    Case 5
                        intIzabraniSeparator = Val(arstrSimbolSeparatora(10))
                        If intIzabraniSeparator = 0 Then intIzabraniSeparator = Val(arstrSimbolSeparatora(11))
                    Case Else
                        intIzabraniSeparator = Val(arstrSimbolSeparatora(11))
                End Select
                ' A negative field counts from the end: with 3 syllables, -1 gives 3 + (-1) + 1 =
                ' 3, the last syllable.
                If intIzabraniSeparator < 0 Then intIzabraniSeparator = intBrojSlogova + intIzabraniSeparator + 1
                ' A result of 1 or less, which includes the case where no field was nonzero,
                ' leaves the word unchanged.
                If intIzabraniSeparator <= 1 Then Exit Sub
                ' For example, with separator "-", the word "abc-def" and a choice of 2, the
                ' syllables "abc-" and "def" join to "abc- def".
                arstrSlogovi(intIzabraniSeparator) = " " & arstrSlogovi(intIzabraniSeparator)
                strRec = Join(arstrSlogovi, "")
        End Select
    End Sub

    ''' <summary>
    ''' Prepares a sentence's words for the letter rules: an optional dictionary lookup and syllable
    ''' split, letter-by-letter spelling of words with no vowel, then a rejoin that glues clitic
    ''' words to their neighbours. intMarker holds the TipReci flags of each word, with the code
    ''' Recnik returns added in, and the second pass reads the flags of a word and its neighbours.
    ''' </summary>
    Private Sub RecUSlova(ByRef strTekst As String)
        Dim strSamoglasnici As String
        Dim intDuzinaSamoglasnika As Short
        Dim strPrethodniSegment As String = ""
        Dim strTekuciSegment As String
        Dim intDuzinaSegmentaReci As Short
        Dim intRedniSegmentReci As Short
        Dim blnSamoglasnikJePronadjen As Boolean
        Dim intIndexSegmenta As Integer
        Dim intPozicija As Short
        Dim arstrReci() As String
        Dim intRecnik As Short
        Dim intMarker() As Short
        Dim blnDaLiJeRecnik As Boolean
        Dim blnDaLiObradaSloga As Boolean
        Dim strNovaRec As String
        strSamoglasnici = "aeiouröyáéíóú"
        intDuzinaSamoglasnika = Len(strSamoglasnici)

        ' Both options are read from the speaker settings on each call, and only the value 1 turns
        ' one on.
        If Val(GetFisOpcija("dictionary")) = 1 Then
            blnDaLiJeRecnik = True
        End If
        If Val(GetFisOpcija("Syllable processing")) = 1 Then
            blnDaLiObradaSloga = True
        End If
        ' The added spaces give empty first and last elements, so each real word has a neighbour
        ' slot in intMarker; loop counter n handles arstrReci(n - 1).
        strTekst = " " & strTekst & " "
        arstrReci = Split(strTekst, " ")
        intDuzinaSegmentaReci = UBound(arstrReci) + 1
        ReDim intMarker(intDuzinaSegmentaReci)
        For intRedniSegmentReci = 2 To intDuzinaSegmentaReci - 1
            strTekuciSegment = arstrReci(intRedniSegmentReci - 1)
            If blnDaLiJeRecnik Then
                ' Recnik may rewrite strTekuciSegment. A nonzero result means the dictionary
                ' handled the word, so syllable splitting is skipped.
                intRecnik = Recnik(strTekuciSegment)
                intMarker(intRedniSegmentReci) = intRecnik
                If intRecnik = 0 Then
                    If blnDaLiObradaSloga Then
                        GlobalnaObradaReci(strTekuciSegment)
                    End If
                End If
            End If
            intPozicija = Len(strTekuciSegment)
            blnSamoglasnikJePronadjen = False
            For intIndexSegmenta = 1 To intDuzinaSamoglasnika
                If InStr(strTekuciSegment, Mid(strSamoglasnici, intIndexSegmenta, 1)) > 0 Then
                    blnSamoglasnikJePronadjen = True
                    Exit For
                End If
            Next
            ' A word with none of the listed vowels, such as "str", becomes "s t r" and is flagged
            ' bezVokala.
            If Not blnSamoglasnikJePronadjen Then
                strNovaRec = ""
                For intIndexSegmenta = 1 To intPozicija
                    strNovaRec = strNovaRec & Mid(strTekuciSegment, intIndexSegmenta, 1) & " "
                Next
                strTekuciSegment = stringChopRight(strNovaRec, 1)
                intMarker(intRedniSegmentReci) = intMarker(intRedniSegmentReci) + TipReci.bezVokala
            End If
            If intRedniSegmentReci = 2 Then
                intMarker(intRedniSegmentReci) = intMarker(intRedniSegmentReci) + TipReci.prva
            End If
            If intRedniSegmentReci = intDuzinaSegmentaReci - 1 Then
                intMarker(intRedniSegmentReci) = intMarker(intRedniSegmentReci) + TipReci.poslednja
            End If

            arstrReci(intRedniSegmentReci - 1) = strTekuciSegment
        Next
        ' In the second pass a proclitic is written without a trailing space so that it joins the
        ' next word, unless that word is vowel-less or the proclitic is last. An enclitic removes
        ' the space before it to join the previous word, unless that word is vowel-less or the
        ' enclitic is first. For example, words A B with A flagged as proclitic and B containing a
        ' vowel give "AB ".
        For intRedniSegmentReci = 2 To intDuzinaSegmentaReci - 1
            strTekuciSegment = arstrReci(intRedniSegmentReci - 1)
            If (intMarker(intRedniSegmentReci) And TipReci.proklitika) = TipReci.proklitika Then
                If (intMarker(intRedniSegmentReci + 1) And TipReci.bezVokala) = TipReci.bezVokala Then
                    strPrethodniSegment = strPrethodniSegment & strTekuciSegment & " "
                ElseIf (intMarker(intRedniSegmentReci) And TipReci.poslednja) = TipReci.poslednja Then
                    strPrethodniSegment = strPrethodniSegment & strTekuciSegment & " "
                Else
                    strPrethodniSegment = strPrethodniSegment & strTekuciSegment
                End If
            ElseIf (intMarker(intRedniSegmentReci) And TipReci.enklitika) = TipReci.enklitika Then
                If (intMarker(intRedniSegmentReci - 1) And TipReci.bezVokala) = TipReci.bezVokala Then
                    strPrethodniSegment = strPrethodniSegment & strTekuciSegment & " "
                ElseIf (intMarker(intRedniSegmentReci) And TipReci.prva) = TipReci.prva Then
                    strPrethodniSegment = strPrethodniSegment & strTekuciSegment & " "
                Else
                    strPrethodniSegment = stringChopRight(strPrethodniSegment, 1) & strTekuciSegment & " "
                End If
            Else
                strPrethodniSegment = strPrethodniSegment & strTekuciSegment & " "
            End If
        Next
        ' The result keeps one trailing space.
        strTekst = strPrethodniSegment
    End Sub
    ''' <summary>
    ''' Rewrites each letter by the first matching rule in its block. The text is padded with two
    ''' spaces on each side so that the five-character window, from two before a letter to two after
    ''' it, stays in range; the padding is left out of the result.
    ''' </summary>
    Private Sub PripremiIzgovor(ByRef strTekst As String)
        Dim intRedniBrojPravila As Short
        Dim intDuzinaTeksta As Short
        Dim intPozicijaTeksta As Short
        Dim intRedniBrojSlova As Short
        Dim strTempText As String
        Dim strSlovo As String
        Dim strNoveSlova() As String
        Dim intPozicija1Slova As Short
        Dim strPolje As String
        strTempText = ""
        ReDim strNoveSlova(5)
        strTekst = "  " & strTekst & "  "
        intDuzinaTeksta = Len(strTekst)
        For intPozicijaTeksta = 3 To intDuzinaTeksta - 2
            strSlovo = Mid(strTekst, intPozicijaTeksta, 1)
            ' A letter's position in group 1's string picks its rule block, and a character not
            ' found there is copied unchanged.
            intPozicija1Slova = InStr(marudtGrupa(1).strNiz, strSlovo)
            If Not InStr(" ", strSlovo) Then
                If intPozicija1Slova = 0 Then
                    GoTo DodajSlovo
                End If
            End If
            For intRedniBrojSlova = 1 To 5
                strNoveSlova(intRedniBrojSlova) = Mid(strTekst, intPozicijaTeksta - 3 + intRedniBrojSlova, 1)
            Next
            ' Rules are tried in file order and the first whose five fields all match wins; if
            ' none matches, the letter is kept.
            For intRedniBrojPravila = 1 To marintBrojPravila(intPozicija1Slova)
                For intRedniBrojSlova = 1 To 5
                    strPolje = marudtSvaPravila1(intPozicija1Slova).arudtPravila(intRedniBrojPravila).arstrPravilo(intRedniBrojSlova)
                    ' A field whose value is 2 matches any character. Any other number names a
                    ' group whose characters are accepted, and text is taken as the set of
                    ' accepted characters. An empty field accepts nothing.
                    If Val(strPolje) = 2 Then
                    Else
                        If IsNumeric(strPolje) Then
                            strPolje = marudtGrupa(Val(strPolje)).strNiz
                        End If
                        ' For example, fields 1 to 5 of "2|2|c|e|2" with field 6 "k" turn a "c"
                        ' followed by "e" into "k", whatever stands around them.
                        If InStr(strPolje, strNoveSlova(intRedniBrojSlova)) = 0 Then GoTo Nastavi
                    End If
                Next
                strSlovo = marudtSvaPravila1(intPozicija1Slova).arudtPravila(intRedniBrojPravila).arstrPravilo(6)
                Exit For
Nastavi:
            Next
DodajSlovo:
            strTempText = strTempText & strSlovo
        Next
        strTekst = strTempText
    End Sub
    ''' <summary>
    ''' Replaces each numeric space-separated token with words from mudtBrojdef and leaves other
    ''' tokens as they are. Numbers of 2 to 12 digits with a nonzero first digit are read as whole
    ''' numbers when the speaker's "cifre" setting is 0. Everything else is read digit by digit.
    ''' </summary>
    Private Sub BrojUTekst(ByRef strTekst As String)
        Static intBrojPoziva As Integer
        Dim strNumberText As String, strReci() As String, strOneNumber As String
        Dim i As Short, j As Short, k As Short, l As Short, intDigits As Short
        Dim intDef() As Short, intStotine As Short
        Dim intDul1 As Short, intDul2 As Short
        Dim strNovaRec As String
        Dim strDefinicija As String
        Dim intStopa As Short
        strNovaRec = ""
        intBrojPoziva = intBrojPoziva + 1
        intStopa = Val(IniProcitajString(mstrGovornikSettings, "basics", "cifre"))
        strReci = Split(strTekst, " ")
        intDul2 = UBound(strReci) + 1
        For i = 1 To intDul2
            ' za sve reci u liniji
            ' provjeri da li je rijec broj
            strDefinicija = strReci(i - 1)
            strDefinicija = Trim(strDefinicija)

            If IsNumeric(strDefinicija) Then
                ' ako je broj
                strNumberText = ""
                intDul1 = Len(strDefinicija)
                ' Twelve digits give four triads, which reach Milijarde, the largest scale in
                ' Broj. A leading zero, as in "007", forces digit-by-digit reading.
                If intDul1 >= 2 And intDul1 <= 12 And intStopa = 0 And Val(Left(strDefinicija, 1)) > 0 Then
                    ' The token is left-padded to whole triads: "12345" has 5 digits and so 2
                    ' triads, is padded to "012345", and gives intDef values 12 and 345.
                    intDigits = Int(intDul1 / 3) + IIf(intDul1 Mod 3 > 0, 1, 0)
                    strDefinicija = New String("0"c, (intDigits * 3 - intDul1)) & strDefinicija
                    ReDim intDef(intDigits)
                    For j = 1 To intDigits
                        intDef(j) = Val(Mid(strDefinicija, (j - 1) * 3 + 1, 3))
                    Next
                    For j = 1 To intDigits
                        intStotine = Int(intDef(j) / 100)
                        k = Int((intDef(j) - 100 * intStotine) / 10)
                        l = intDef(j) - 100 * intStotine - 10 * k
                        ' An all-zero triad after the first one, such as the last two triads of
                        ' 1000000, adds nothing, so no scale word is emitted for it.
                        If intStotine + k + l = 0 And j > 1 Then
                            Continue For
                        End If

                        strOneNumber = mudtBrojdef.arudtSveDesetice(Broj.Stotine).arstrDefinicije(intStotine)
                        Select Case k
                            Case 0
                                ' The scale of triad j is intDigits - j + 1: 1 for units, 2 for
                                ' thousands, 3 for millions, 4 for billions. With no tens digit,
                                ' the scale word is taken from the scale list at the units digit,
                                ' so those lists hold combined digit-and-scale phrases.
                                Select Case intDigits - j + 1
                                    Case 1 ' jedini
                                        If l > 0 Then
                                            If intStotine = 0 Then
                                                strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(l)
                                            Else
                                                strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(l)
                                            End If
                                        End If
                                    Case 2 'hiljade
                                        If intStotine > 0 Then
                                            strOneNumber = strOneNumber & " "
                                        End If
                                        strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(l)
                                    Case 3 ' miliona
                                        If intStotine > 0 Then
                                            strOneNumber = strOneNumber & " "
                                        End If
                                        strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(l)
                                    Case 4 ' milijarde
                                        If intStotine > 0 Then
                                            strOneNumber = strOneNumber & " "
                                        End If
                                        strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(l)
                                End Select
                            ' Tracing 12345: triad 12 has k 1 and l 2, giving Stotine(0) and
                            ' DrugaDesetica(2) and then Hiljade(0), since teens use entry 0 of the
                            ' scale list. Triad 345 gives Stotine(3), Desetice(4) and Cifre(5),
                            ' joined by spaces.
                            Case 1
                                If intStotine > 0 Then
                                    strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.DrugaDesetica).arstrDefinicije(l)
                                Else
                                    strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.DrugaDesetica).arstrDefinicije(l)
                                End If
                                Select Case intDigits - j + 1
                                    Case 1
                                    Case 2
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(0)
                                    Case 3
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(0)
                                    Case 4
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(0)
                                End Select
                            Case Else
                                If intStotine > 0 Then
                                    strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Desetice).arstrDefinicije(k)
                                Else
                                    strOneNumber = strOneNumber & mudtBrojdef.arudtSveDesetice(Broj.Desetice).arstrDefinicije(k)
                                End If
                                Select Case intDigits - j + 1
                                    Case 1
                                        If l > 0 Then
                                            strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(l)
                                        End If
                                    Case 2
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Hiljade).arstrDefinicije(l)
                                    Case 3
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Milioni).arstrDefinicije(l)
                                    Case 4
                                        strOneNumber = strOneNumber & " " & mudtBrojdef.arudtSveDesetice(Broj.Milijarde).arstrDefinicije(l)
                                End Select
                        End Select
                        If j = 1 Then
                            strNumberText = strNumberText & strOneNumber
                        Else
                            strNumberText = strNumberText & " " & strOneNumber
                        End If
                    Next
                Else
                    ' cifra po cifra
                    For j = 1 To intDul1
                        ' Val of a single character: a non-digit such as "-" or "." inside a
                        ' numeric token gives 0 and is read with the zero word.
                        l = Val(Mid(strDefinicija, j, 1))
                        If j > 1 Then
                            strNumberText = strNumberText & " " & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(l)
                        Else
                            strNumberText = strNumberText & mudtBrojdef.arudtSveDesetice(Broj.Cifre).arstrDefinicije(l)
                        End If
                    Next
                End If
                ' When the number text starts with this phrase, Replace rewrites every occurrence
                ' in it, not only the leading one.
                If InStr(strNumberText, "jedna hiljada") = 1 Then
                    strNumberText = Replace(strNumberText, "jedna hiljada", "hiljadu")
                End If
                If InStr(strNumberText, "jedna tisuća") = 1 Then
                    strNumberText = Replace(strNumberText, "jedna tisuća", "tisuću")
                End If
                strDefinicija = strNumberText
                strNovaRec = strNovaRec & strDefinicija & " "
            Else
                strNovaRec = strNovaRec & strDefinicija & " "
            End If
        Next
        ' Tokens are rejoined with single spaces, so empty tokens from repeated spaces are kept,
        ' and the final space is removed.
        strTekst = stringChopRight(strNovaRec, 1)
    End Sub
    ''' <summary>
    ''' Used in mode 12. English position words are replaced with the language's words from
    ''' garstrSimboli when a number stands next to them; for example, "3 of 10" keeps both numbers
    ''' and swaps "of" for the PositionText symbol.
    ''' </summary>
    Private Function ObradaPozicije(ByRef strTekst As String) As String
        Dim arstrReci() As String
        Dim intDuzinaNiza As Short
        Dim intRedniBrojElementaNiza As Short
        Dim strRec As String
        Dim strNovaRec As String
        strNovaRec = ""
        ' The "start" and "end" sentinels give the first and last real words a neighbour, so
        ' looking one element back or ahead stays inside the array; the sentinels are dropped when
        ' the words are rejoined.
        strTekst = "start" & " " & strTekst & " " & "end"
        arstrReci = Split(strTekst, " ")
        intDuzinaNiza = UBound(arstrReci) + 1
        For intRedniBrojElementaNiza = 1 To intDuzinaNiza
            strRec = LCase(arstrReci(intRedniBrojElementaNiza - 1))
            Select Case strRec
                Case "of"
                    ' "of", "item" and "items" need a number before them, and "level", "row" and
                    ' "column" need one after them. Only the comparison uses the lowercased word;
                    ' all other words keep their case.
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza - 2)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.PositionText) 'od
                    End If
                Case "item"
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza - 2)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.SingleItemText) 'točka
                    End If
                Case "items"
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza - 2)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.PluralItemTekst)  'točki
                    End If
                Case "level"
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.LevelText)  'razina
                    End If
                Case "row"
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.RowText)    'red
                    End If
                Case "column"
                    If IsNumeric(arstrReci(intRedniBrojElementaNiza)) Then
                        arstrReci(intRedniBrojElementaNiza - 1) = garstrSimboli(simboli.ColumnText)    'stupac
                    End If
            End Select
        Next
        For intRedniBrojElementaNiza = 2 To intDuzinaNiza - 1
            strNovaRec = strNovaRec & arstrReci(intRedniBrojElementaNiza - 1) & " "
        Next
        strNovaRec = stringChopRight(strNovaRec, 1)
        ObradaPozicije = strNovaRec
    End Function

    ''' <summary>
    ''' Final cleanup: removes the " ' " markers that PripremiTekst puts around punctuation and, in
    ''' mode 34, turns the placeholder character for "..." back into a period.
    ''' </summary>
    Private Sub Interpunkcija( _
                ByRef strTekst As String, _
                ByRef intNacin As Short _
            )
        strTekst = Replace(strTekst, " ' ", "")
        If intNacin = 34 Then strTekst = Replace(strTekst, Chr(EM_SCROLLCARET), ".")
    End Sub

    ''' <summary>
    ''' Appends a line of text to test.txt in the language settings folder, followed by the mode in
    ''' parentheses when one is given.
    ''' </summary>
    Private Sub PisiUFajl( _
                ByRef strText As String, _
                Optional ByRef intNacin As Short = 0 _
            )
        Dim strFajlPut As String
        Dim strZvuk As String
        strFajlPut = mstrLSPut & "\test.txt"
        strZvuk = strText & vbCrLf
        If intNacin > 0 Then
            strZvuk = strZvuk & " (" & VB6.Format(intNacin) & ")"
        End If
        TekstUFajl(strFajlPut, strZvuk, 3)
    End Sub

    ''' <summary>
    ''' Finds where the buffered text can be cut for speaking and returns that length, or 0 when
    ''' there is no cut point. A trailing digit cuts the whole buffer. Otherwise the marks are tried
    ''' by kind in the order ?, !, ..., ., ; and :, and the last occurrence of the first kind
    ''' present wins even if a lower-ranked mark stands further right. In "A? B. C" the cut falls
    ''' after "?". A double quote right after the mark is included.
    ''' </summary>
    Private Function Presek() As Short
        Dim intTemp As Short
        Dim intIztaci As Short
        intIztaci = 0
        intTemp = 0
        If IsNumeric(Right(gstrTekst, 1)) Then
            intIztaci = Len(gstrTekst)
            intTemp = intIztaci
        Else
            intIztaci = InStrRev(gstrTekst, "?")
            If intIztaci > 0 Then
                If Mid(gstrTekst, intIztaci + 1, 1) = Chr(34) Then
                    'PODEBLJANO NAKON ZATVORENIH NAVODNIKA UVIDJamo DA LI JE KRAJ LINIJE JER NE MOZEMO BEZ PROCITAVANJA USLEDECEG KARATAKA
                    intTemp = intIztaci + 1
                Else
                    intTemp = intIztaci
                End If
            Else
                intIztaci = InStrRev(gstrTekst, "!")
                If intIztaci > 0 Then
                    If Mid(gstrTekst, intIztaci + 1, 1) = Chr(34) Then
                        intTemp = intIztaci + 1
                    Else
                        intTemp = intIztaci
                    End If
                Else
                    intIztaci = InStrRev(gstrTekst, "...")
                    If intIztaci > 0 Then
                        If Mid(gstrTekst, intIztaci + 3, 1) = Chr(34) Then
                            intTemp = intIztaci + 3
                        Else
                            ' For "..." found at position p, the cut covers the third dot at p +
                            ' 2, or reaches p + 3 when a quote follows.
                            intTemp = intIztaci + 2
                        End If
                    Else
                        intIztaci = InStrRev(gstrTekst, ".")
                        If intIztaci > 0 Then
                            If Mid(gstrTekst, intIztaci + 1, 1) = Chr(34) Then
                                intTemp = intIztaci + 1
                            Else
                                intTemp = intIztaci
                            End If
                        Else
                            intIztaci = InStrRev(gstrTekst, ";")
                            If intIztaci > 0 Then
                                If Mid(gstrTekst, intIztaci + 1, 1) = Chr(34) Then
                                    intTemp = intIztaci + 1
                                Else
                                    intTemp = intIztaci
                                End If
                            Else
                                intIztaci = InStrRev(gstrTekst, ":")
                                If intIztaci > 0 Then
                                    If Mid(gstrTekst, intIztaci + 1, 1) = Chr(34) Then
                                        intTemp = intIztaci + 1
                                    Else
                                        intTemp = intIztaci
                                    End If
                                Else
                                    intTemp = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Presek = intTemp
    End Function

    ''' <summary>
    ''' Returns the argument with leading and trailing spaces trimmed.
    ''' </summary>
    Public Function Proba(ByRef strPolazni As String) As String
        Proba = Trim(strPolazni)
    End Function

    ''' <summary>
    ''' Normalises raw text for the rest of the chain. It collapses repeats and puts each character
    ''' into a TipSlova class. It then decides, from each character's class and its neighbours'
    ''' classes, whether to keep the character, replace it with a space, add a space after it, or
    ''' wrap it in " ' " markers. The two-space padding lets the second pass look up to two
    ''' characters ahead and one behind without bounds checks, and the output is lowercased.
    ''' </summary>
    Private Sub PripremiTekst(ByRef strTekst As String, ByRef intNacin As Short)
        Dim strNovoSlovo() As String
        Dim intKod() As Short
        Dim intKodSlova As Short
        Dim blnLevBeli As Boolean
        Dim blnDesniNavodnik As Boolean
        Dim blnPreskoci As Boolean
        Dim blnLevNavodnik As Boolean
        Dim intDuzina As Short
        Dim intPozicija As Short
        Dim strSlovo As String
        Dim strSeparatori As String
        Dim strTempText As String
        strTempText = ""
        Dim strSlova As String
        Dim strInterpunkcija As String
        If Not ReciZ1() Then
            strTekst = "ID programa za registraciju je " + gstrIdeja2
        End If
        strSlova = marudtGrupa(1).strNiz
        strInterpunkcija = ".,:-`=[];'/~!@#$%^&*()_+{}<>?""" '- krov je u pitanju
        strSeparatori = ".,?!:;" & Chr(EM_SCROLLCARET)
        UkloniPonavljanja(strTekst)
        intDuzina = Len(strTekst)
        ' Empty text is spoken as the BlankText symbol, except in mode 34, the buffered path,
        ' where it stays empty; a one-character text is only lowercased.
        If intDuzina = 0 And intNacin <> 34 Then
            strTekst = garstrSimboli(simboli.BlankText) 'prazno
            Exit Sub
        ElseIf Len(strTekst) < 2 Then
            strTekst = LCase(strTekst)
            Exit Sub
        Else
            ' "..." becomes a single placeholder character, which strSeparatori lists, so it is
            ' handled as a separator below.
            strTekst = Replace(strTekst, "...", Chr(EM_SCROLLCARET))
        End If
        strTekst = "  " & strTekst & "  "
        intDuzina = Len(strTekst)
        ReDim strNovoSlovo(intDuzina)
        ReDim intKod(intDuzina)
        For intPozicija = 1 To intDuzina
            strSlovo = Mid(strTekst, intPozicija, 1)

            ' The tests run in order, so "." is a Tacka and "," a separator even though
            ' strInterpunkcija also contains them; only characters that reach the sixth test
            ' become Interpunkcija.
            If InStr(" ", strSlovo) > 0 Then
                intKodSlova = TipSlova.Razmak
            ElseIf InStr(strSlova, LCase(strSlovo)) > 0 Then
                intKodSlova = TipSlova.Slovo
            ElseIf InStr("-", strSlovo) > 0 Then
                intKodSlova = TipSlova.crtica
            ElseIf InStr(".", strSlovo) > 0 Then
                intKodSlova = TipSlova.Tacka
            ElseIf InStr(strSeparatori, strSlovo) > 0 Then
                intKodSlova = TipSlova.separator
            ElseIf InStr(strInterpunkcija, strSlovo) > 0 Then
                intKodSlova = TipSlova.Interpunkcija 'preskace ih
            ElseIf InStr("0", strSlovo) > 0 Then
                intKodSlova = TipSlova.Nula
            ElseIf IsNumeric(strSlovo) Then
                intKodSlova = TipSlova.Cifra
            Else
                intKodSlova = TipSlova.Nepoznato
            End If
            strNovoSlovo(intPozicija) = strSlovo
            intKod(intPozicija) = intKodSlova
        Next
        ' Positions 1 and 2 and the last two positions are padding and are not written out.
        ' Changing intKod at one position changes how the next position sees its left neighbour.
        For intPozicija = 3 To intDuzina - 2
            blnLevBeli = False
            blnLevNavodnik = False
            blnDesniNavodnik = False
            blnPreskoci = False
            Select Case intKod(intPozicija)
                Case TipSlova.Slovo 'LSlovo
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Slovo 'Lsleovo
                            ' The first InStr is nonzero when the letter equals its lowercase
                            ' form, and the second when the next letter equals its uppercase form,
                            ' so "aB" becomes "a B".
                            If InStr(strNovoSlovo(intPozicija), LCase(strNovoSlovo(intPozicija))) Then
                                If InStr(strNovoSlovo(intPozicija + 1), UCase(strNovoSlovo(intPozicija + 1))) Then
                                    blnLevBeli = True 'PO SRPSKOM RECNIKU U to slucaju je lSlovo a ne Lslovo
                                    intKod(intPozicija) = TipSlova.Razmak
                                End If
                            End If
                        ' A letter followed by a digit or a hyphen gets a space after it, so "ab5"
                        ' becomes "ab 5".
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.crtica
                            blnLevBeli = True
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Cifra, TipSlova.Nula 'Broj
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.Razmak
                        ' A digit followed by a period or separator gets a " ' " marker after it.
                        Case TipSlova.Tacka, TipSlova.separator
                            blnDesniNavodnik = True
                        Case Else
                            blnLevBeli = True
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Tacka 'Separator
                    ' A period or separator after a letter or digit is wrapped in markers; after
                    ' anything else it becomes a space.
                    Select Case intKod(intPozicija - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            'uzima se za tacku u brojevima ali i za kraj recenice
                            blnLevNavodnik = True
                            blnDesniNavodnik = True
                        Case Else
                            strNovoSlovo(intPozicija) = " "
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.crtica 'minus
                    blnLevBeli = True
                Case TipSlova.separator
                    Select Case intKod(intPozicija - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            'uzima se za tacku u brojevima ali i za kraj recenice
                            blnLevNavodnik = True
                            blnDesniNavodnik = True
                        Case Else
                            strNovoSlovo(intPozicija) = " "
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Razmak
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Razmak
                            blnPreskoci = True
                            ' A space is dropped when it is followed by another space, by a
                            ' separator, or by a period standing alone between spaces. It takes
                            ' over the previous class, so the mark still sees a letter or digit
                            ' before it. With "word .", the space is dropped and given the class
                            ' of "d", and the period is then wrapped in markers.
                            intKod(intPozicija) = intKod(intPozicija - 1)
                        Case TipSlova.Tacka
                            Select Case intKod(intPozicija + 2)
                                Case TipSlova.Razmak
                                    blnPreskoci = True
                                    intKod(intPozicija) = intKod(intPozicija - 1)
                            End Select
                        Case TipSlova.separator
                            blnPreskoci = True
                            intKod(intPozicija) = intKod(intPozicija - 1)
                    End Select
                Case TipSlova.Interpunkcija
                    blnLevNavodnik = True
                    blnDesniNavodnik = True
                Case TipSlova.Nepoznato
                    strNovoSlovo(intPozicija) = " "
                    intKod(intPozicija) = TipSlova.Razmak
            End Select
            ' Interpunkcija removes these markers at the end; until then they keep punctuation a
            ' separate token for BrojUTekst and RecUSlova.
            If blnLevNavodnik Then strTempText = strTempText & " ' "
            If Not blnPreskoci Then strTempText = strTempText & strNovoSlovo(intPozicija)
            If blnLevBeli Then strTempText = strTempText & " "
            If blnDesniNavodnik Then strTempText = strTempText & " ' "
        Next
        strTempText = LCase(strTempText)
        strTekst = strTempText
    End Sub

    ''' <summary>
    ''' Streaming entry point: appends a fragment to gstrTekst and returns the processed text when a
    ''' piece is ready, or "" otherwise. intAkcija 0 speaks up to the Presek cut point, or flushes
    ''' everything once more than five calls pass without a cut; 1 discards the buffer; 2 flushes
    ''' it. For example, "Hello wor-" followed by "ld. Next" returns "" on the first call, then the
    ''' processed " Hello world.", and keeps " Next".
    ''' </summary>
    Public Function ReciSve(ByRef strTekst As String, ByRef intAkcija As Short) As String
        Static intBrojac As Short
        Static intRecnik As Short
        Dim intPresek As Integer, strPoziv As String
        ReciSve = ""
        strPoziv = ""
        ' An empty fragment means flush. intAkcija is ByRef, so the caller's variable also becomes
        ' 2.
        If Len(strTekst) = 0 Then intAkcija = 2
        ' intRecnik is 1 after a trailing hyphen or a flush, and the next fragment is then glued
        ' on without a space; the hyphen itself is removed below.
        If intRecnik > 0 Then
            gstrTekst = gstrTekst & strTekst
        Else
            gstrTekst = gstrTekst & " " & strTekst
        End If
        If Right(gstrTekst, 1) = "-" Then
            gstrTekst = stringChopRight(gstrTekst, 1)
            intRecnik = 1
        Else
            intRecnik = 0
        End If
        intBrojac = intBrojac + 1
        Select Case intAkcija
            Case 0
                intPresek = Presek()
                If intPresek > 0 Then
                    ' The part up to the cut is processed, and the remainder stays in gstrTekst
                    ' for later calls.
                    strPoziv = Left(gstrTekst, intPresek)
                    gstrTekst = stringChopLeft(gstrTekst, intPresek)
                    strPoziv = ObradaTeksta(strPoziv, 34)
                    intBrojac = 0
                Else
                    ' intBrojac counts calls since the last output, so a buffer with no sentence
                    ' end is still spoken on the sixth such call.
                    If intBrojac > 5 Then
                        strPoziv = gstrTekst
                        gstrTekst = ""
                        intRecnik = 1
                        strPoziv = ObradaTeksta(strPoziv, 34)
                        intBrojac = 0
                    Else
                        strPoziv = ""
                    End If
                End If
            Case 1
                gstrTekst = ""
                intRecnik = 1
                strPoziv = ""
                intBrojac = 0
            Case 2
                strPoziv = gstrTekst
                gstrTekst = ""
                intRecnik = 1
                strPoziv = ObradaTeksta(strPoziv, 34)
                intBrojac = 0
        End Select
        ReciSve = strPoziv
    End Function

    ''' <summary>
    ''' Order matters. Filtering runs first so later stages see mapped characters. PripremiTekst
    ''' must split numbers off before BrojUTekst, and numbers must be words before RecUSlova, which
    ''' would otherwise spell digit strings as vowel-less words. Mode 12 first translates position
    ''' words, and when ObradaZvukom returns True the result is empty. So is it when the language
    ''' data did not load (gintError other than 0 and 20).
    ''' </summary>
    Public Function ObradaTeksta(ByRef strTekst As String, ByRef intNacin As Short) As String
        If Not ReciZ1() Then
            ObradaTeksta = "ID programa za registraciju je " + gstrIdeja2
        End If
        If gintError <> 0 And gintError <> 20 Then Return ""
        If ObradaZvukom(strTekst, intNacin) Then
            ObradaTeksta = ""
        Else
            If intNacin = 12 Then
                strTekst = ObradaPozicije(strTekst)
            End If
            Filtriranje(strTekst)
            PripremiTekst(strTekst, intNacin)
            BrojUTekst(strTekst)
            RecUSlova(strTekst)
            ' Direct replacements work on the words that RecUSlova produced and run before
            ' PripremiIzgovor, so the letter rules also apply to replaced text.
            IzvrsiDirektneZamene(strTekst)
            PripremiIzgovor(strTekst)
            Interpunkcija(strTekst, intNacin)
            BiseraZastoj(strTekst, intNacin)
            ObradaTeksta = strTekst
        End If
    End Function
    ''' <summary>
    ''' File variant of PripremiTekst with the same two passes, but with these differences: no
    ''' shortcut for empty or one-character text, and strSeparatori without the "..." placeholder.
    ''' Listed punctuation becomes a plain space instead of being wrapped in markers. A period
    ''' inside a word or number is spoken as the MidwordPeriodText symbol, and a minus before a
    ''' number as NumericNegatorText.
    ''' </summary>
    Private Sub PripremiTekstZaFajl(ByRef strTekst As String, ByRef intNacin As Short)
        Dim strNovoSlovo() As String
        Dim intKod() As Short
        Dim intKodSlova As Short
        Dim blnLevBeli As Boolean
        Dim blnDesniNavodnik As Boolean
        Dim blnPreskoci As Boolean
        Dim blnLevNavodnik As Boolean
        Dim intDuzina As Short
        Dim intPozicija As Short
        Dim strSlovo As String
        Dim strSeparatori As String
        Dim strTempText As String
        Dim strSlova As String
        Dim strInterpunkcija As String

        strTempText = ""
        strSlova = marudtGrupa(1).strNiz
        strInterpunkcija = ".,:-`=[];'/~!@#$%^&*()_+{}<>?""" '- krov je u pitanju
        strSeparatori = ".,?!:;"
        UkloniPonavljanja(strTekst)
        strTekst = Replace(strTekst, "...", Chr(EM_SCROLLCARET))
        strTekst = "  " & strTekst & "  "
        intDuzina = Len(strTekst)
        ReDim strNovoSlovo(intDuzina)
        ReDim intKod(intDuzina)
        For intPozicija = 1 To intDuzina
            strSlovo = Mid(strTekst, intPozicija, 1)
            If InStr(" ", strSlovo) > 0 Then
                intKodSlova = TipSlova.Razmak
            ElseIf InStr(strSlova, LCase(strSlovo)) > 0 Then
                intKodSlova = TipSlova.Slovo
            ElseIf InStr("-", strSlovo) > 0 Then
                intKodSlova = TipSlova.crtica
            ElseIf InStr(".", strSlovo) > 0 Then
                intKodSlova = TipSlova.Tacka
            ElseIf InStr(strSeparatori, strSlovo) > 0 Then
                intKodSlova = TipSlova.separator
            ElseIf InStr(strInterpunkcija, strSlovo) > 0 Then
                strSlovo = " "
                intKodSlova = TipSlova.Razmak 'preskace ih
            ElseIf InStr("0", strSlovo) > 0 Then
                intKodSlova = TipSlova.Nula
            ElseIf IsNumeric(strSlovo) Then
                intKodSlova = TipSlova.Cifra
            Else
                intKodSlova = TipSlova.Nepoznato
            End If
            strNovoSlovo(intPozicija) = strSlovo
            intKod(intPozicija) = intKodSlova
        Next
        For intPozicija = 3 To intDuzina - 2
            blnLevBeli = False
            blnLevNavodnik = False
            blnDesniNavodnik = False
            blnPreskoci = False
            Select Case intKod(intPozicija)
                Case TipSlova.Slovo 'LSlovo
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Slovo 'Lsleovo
                            If InStr(strNovoSlovo(intPozicija), LCase(strNovoSlovo(intPozicija))) Then
                                If InStr(strNovoSlovo(intPozicija + 1), UCase(strNovoSlovo(intPozicija + 1))) Then
                                    blnLevBeli = True 'PO SRPSKOM RECNIKU U to slucaju je lSlovo a ne Lslovo
                                    intKod(intPozicija) = TipSlova.Razmak
                                End If
                            End If
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.crtica
                            blnLevBeli = True
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Cifra, TipSlova.Nula 'Broj
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Cifra, TipSlova.Nula, TipSlova.Razmak
                        Case TipSlova.Tacka, TipSlova.separator
                            blnDesniNavodnik = True
                        Case Else
                            blnLevBeli = True
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Tacka 'Separator je tacka
                    Select Case intKod(intPozicija - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            Select Case intKod(intPozicija + 1)
                                Case TipSlova.Razmak
                                    blnLevNavodnik = True
                                    blnDesniNavodnik = True
                                Case Else
                                    ' A period between a letter or digit and a non-space
                                    ' character, as in "3.14", becomes the MidwordPeriodText
                                    ' symbol with spaces around it, so it also splits the word.
                                    strNovoSlovo(intPozicija) = " " & Replace(garstrSimboli(simboli.MidwordPeriodText), "tsch", "č") & " "
                                    intKod(intPozicija) = TipSlova.Razmak '1 -gov ostalo, prekida slogove
                            End Select
                        Case Else
                            strNovoSlovo(intPozicija) = " "
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.crtica 'minus
                    ' A hyphen before a digit, or before a period followed by a digit as in "-.5",
                    ' is read as NumericNegatorText. Before a letter it gets a space after it, and
                    ' otherwise it is kept as it is.
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Cifra, TipSlova.Nula
                            strNovoSlovo(intPozicija) = garstrSimboli(simboli.NumericNegatorText) & " "
                        Case TipSlova.Tacka
                            Select Case intKod(intPozicija + 2)
                                Case TipSlova.Cifra, TipSlova.Nula
                                    strNovoSlovo(intPozicija) = garstrSimboli(simboli.NumericNegatorText) & " "
                            End Select
                        Case TipSlova.Slovo
                            blnLevBeli = True
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.separator
                    Select Case intKod(intPozicija - 1)
                        Case TipSlova.Cifra, TipSlova.Slovo, TipSlova.Nula
                            'uzima se za tacku u brojevima ali i za kraj recenice
                            blnLevNavodnik = True
                            blnDesniNavodnik = True
                        Case Else
                            strNovoSlovo(intPozicija) = " "
                            intKod(intPozicija) = TipSlova.Razmak
                    End Select
                Case TipSlova.Razmak
                    Select Case intKod(intPozicija + 1)
                        Case TipSlova.Razmak
                            blnPreskoci = True
                            intKod(intPozicija) = intKod(intPozicija - 1)
                        Case TipSlova.Tacka
                            Select Case intKod(intPozicija + 2)
                                Case TipSlova.Razmak
                                    blnPreskoci = True
                                    intKod(intPozicija) = intKod(intPozicija - 1)
                            End Select
                        Case TipSlova.separator
                            blnPreskoci = True
                            intKod(intPozicija) = intKod(intPozicija - 1)
                    End Select
                Case TipSlova.Interpunkcija
                    blnLevNavodnik = True
                    blnDesniNavodnik = True
                Case TipSlova.Nepoznato
                    strNovoSlovo(intPozicija) = " "
                    intKod(intPozicija) = TipSlova.Razmak
            End Select
            If blnLevNavodnik Then strTempText = strTempText & " ' "
            If Not blnPreskoci Then strTempText = strTempText & strNovoSlovo(intPozicija)
            If blnLevBeli Then strTempText = strTempText & " "
            If blnDesniNavodnik Then strTempText = strTempText & " ' "
        Next
        strTempText = LCase(strTempText)
        strTekst = strTempText
    End Sub

    ''' <summary>
    ''' Same buffering as ReciSve, with its own call counter and hyphen flag, but routed through
    ''' ObradaTekstaZaFajl; it appends to the same gstrTekst.
    ''' </summary>
    Public Function ReciSveZaFajl(ByRef strTekst As String, ByRef intAkcija As Short) As String
        Static intBrojac As Short
        Static intRecnik As Short
        Dim intPresek As Integer, strPoziv As String
        ReciSveZaFajl = ""
        strPoziv = ""
        If Len(strTekst) = 0 Then intAkcija = 2
        If intRecnik > 0 Then
            gstrTekst = gstrTekst & strTekst
        Else
            gstrTekst = gstrTekst & " " & strTekst
        End If
        If Right(gstrTekst, 1) = "-" Then
            gstrTekst = stringChopRight(gstrTekst, 1)
            intRecnik = 1
        Else
            intRecnik = 0
        End If
        intBrojac = intBrojac + 1
        Select Case intAkcija
            Case 0
                intPresek = Presek()
                If intPresek > 0 Then
                    strPoziv = Left(gstrTekst, intPresek)
                    gstrTekst = stringChopLeft(gstrTekst, intPresek)
                    strPoziv = ObradaTekstaZaFajl(strPoziv, 34)
                    intBrojac = 0
                Else
                    If intBrojac > 5 Then
                        strPoziv = gstrTekst
                        gstrTekst = ""
                        intRecnik = 1
                        strPoziv = ObradaTekstaZaFajl(strPoziv, 34)
                        intBrojac = 0
                    Else
                        strPoziv = ""
                    End If
                End If
            Case 1
                gstrTekst = ""
                intRecnik = 1
                strPoziv = ""
                intBrojac = 0
            Case 2
                strPoziv = gstrTekst
                gstrTekst = ""
                intRecnik = 1
                strPoziv = ObradaTekstaZaFajl(strPoziv, 34)
                intBrojac = 0
        End Select
        ReciSveZaFajl = strPoziv
    End Function

    ''' <summary>
    ''' File counterpart of ObradaTeksta, with no ObradaZvukom check and no position words. Any
    ''' gintError above 0, including 20, gives "".
    ''' </summary>
    Public Function ObradaTekstaZaFajl(ByRef strTekst As String, ByRef intNacin As Short) As String
        If gintError > 0 Then
            ObradaTekstaZaFajl = ""
            Exit Function
        End If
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

    ''' <summary>
    ''' Puts spaces around ". ", ", ", "? " and "! " so each mark becomes a separate token. A mark
    ''' at the very end of the text, with no space after it, is left as it is.
    ''' </summary>
    Public Function EloqZastoj(ByRef strTekst As String) As String
        strTekst = Replace(strTekst, ". ", " . ")
        strTekst = Replace(strTekst, ", ", " , ")
        strTekst = Replace(strTekst, "? ", " ? ")
        strTekst = Replace(strTekst, "! ", " ! ")
        EloqZastoj = strTekst
    End Function

    ''' <summary>
    ''' Pages through an edit control in blocks of 2000 characters. With lngTemp 0 it returns the
    ''' page holding the selection start. Otherwise it moves the caret to the start of page lngTemp,
    ''' clamped between 1 and the last page, scrolls it into view, and returns 0.
    ''' </summary>
    Public Function FisPage(ByRef hwnd As Integer, ByRef lngTemp As Integer) As Integer
        Dim intLineLength As Integer
        Dim lngLinija As Integer, lngEndLine As Integer, lngEndChar As Integer
        Dim intZadnja As Short, intPrva As Short
        Dim lngStart As Integer
        Dim lngEndText As Integer
        Dim lngStartLine As Integer
        SendMessage1(hwnd, EM_GETSEL, lngStart, lngEndChar)
        lngLinija = SendMessage0(hwnd, EM_LINEFROMCHAR, lngStart, 0) + 1
        lngEndLine = SendMessage0(hwnd, EM_GETLINECOUNT, 0, 0)
        ' The last line's first character index plus its length gives the end of the text, e.g. a
        ' last line starting at 4000 with 500 characters gives 4500, which is page 3.
        lngStartLine = SendMessage0(hwnd, EM_LINEINDEX, lngEndLine - 1, 0)
        intLineLength = SendMessage0(hwnd, EM_LINELENGTH, lngStartLine, 0)
        lngEndText = lngStartLine + intLineLength
        ' Dividing with "/", rounding into a Short, then adding 1 when the rounded value is below
        ' the quotient gives the ceiling of the quotient.
        intZadnja = lngEndText / 2000
        If intZadnja < lngEndText / 2000 Then intZadnja = intZadnja + 1
        ' Page of the caret: a selection start of 1999 gives 2000/2000, page 1. A start of 2000
        ' gives 2001/2000, which rounds to 1 and is raised to page 2.
        intPrva = (lngStart + 1) / 2000
        If intPrva < (lngStart + 1) / 2000 Then intPrva = intPrva + 1
        If lngTemp = 0 Then
            FisPage = intPrva
        Else
            If lngTemp < 0 Then lngTemp = 1
            If lngTemp > intZadnja Then lngTemp = intZadnja
            ' Page 3 starts at character 4000, and an empty selection there moves the caret
            ' without selecting text. lngTemp is ByRef, so the caller sees the clamped page.
            lngStart = (lngTemp - 1) * 2000
            lngEndChar = lngStart
            SendMessage0(hwnd, EM_SETSEL, lngStart, lngEndChar)
            SendMessage0(hwnd, EM_SCROLLCARET, 0, 0)
        End If
    End Function

    ''' <summary>
    ''' Collects debug lines in gstrDDebug, optionally preceded by a heading line; each added line
    ''' starts with a CRLF.
    ''' </summary>
    Private Sub DDebug(ByRef strText As String, Optional ByRef strNajava As String = "")
        If strNajava <> "" Then gstrDDebug = gstrDDebug & vbCrLf & strNajava
        gstrDDebug = gstrDDebug & vbCrLf & strText
    End Sub

    Private Sub Class_Terminate_Renamed()
    End Sub

    ''' <summary>
    ''' Loads the number words. The section name is "numbers" plus the glaslanguage value from
    ''' languages.ini. In that section, keys d01 to d07 each hold ten "|"-separated entries, stored
    ''' by digit 0 to 9; StringSegment is 1-based, hence j + 1.
    ''' </summary>
    Private Sub J01ProcitajBrojeve()
        Dim i As Short
        Dim j As Short
        Dim str As String
        Dim strTemp As String
        Dim strVerzijaJezika As String
        strTemp = mstrGlasSettings
        strVerzijaJezika = "numbers" & IniProcitajString(strTemp, "settings", "glaslanguage")
        strTemp = mstrNumbersPut
        ' Entry 0 of arudtSveDesetice is allocated but not filled, since Broj starts at 1.
        ReDim mudtBrojdef.arudtSveDesetice(mintBrojDesetica)
        For i = Broj.Cifre To Broj.Milijarde
            ReDim mudtBrojdef.arudtSveDesetice(i).arstrDefinicije(9)
        Next
        For i = Broj.Cifre To Broj.Milijarde
            str = "d0" & VB6.Format(i)
            strTemp = IniProcitajString(mstrNumbersPut, strVerzijaJezika, str)
            For j = 0 To 9
                mudtBrojdef.arudtSveDesetice(i).arstrDefinicije(j) = StringSegment(strTemp, "|", j + 1)
            Next
        Next
    End Sub

    Private Sub J02ProcitajTastature()
        Dim i As Short
        Dim strTastatura As String
        Dim saTastatura() As String
        Dim saSegmenti() As String
        Dim intDuzinaNiza As Short
        Dim strSePodeli As String
        Dim strProba As String
        strSePodeli = Chr(167)
        strTastatura = mstrKeyboardsPut
        saTastatura = Split(ProcitajBinarno(strTastatura, True), vbCrLf)
        intDuzinaNiza = UBound(saTastatura)
        mint1BrojTastatura = intDuzinaNiza
        If mint1BrojTastatura > 0 Then ReDim marudtTastature1(mint1BrojTastatura)
        For i = 1 To mint1BrojTastatura
            strProba = saTastatura(i)
            saSegmenti = Split(strProba, strSePodeli)
            With marudtTastature1(i)
                .lngIDTastature = Val(saSegmenti(0)) 'id tastature
                .strImeTastature = saSegmenti(1) 'ime tastature 
                .strTastaturaBezShifta = saSegmenti(2) 'slova tastature
                .strTastaturaSaShiftom = saSegmenti(3) 'slova sa shift-om
            End With
        Next
    End Sub

    ''' <summary>
    ''' Loads the prefilters named by the speaker's "filter" setting, a "|"-separated id list whose
    ''' order becomes the priority in Filtriranje. Each filters.dat line after the first is split on
    ''' Chr(167) into id, name, Chr(166)-separated input codes and output string, and is stored in
    ''' each slot whose id it matches. An id with no matching line leaves an empty filter that
    ''' matches nothing.
    ''' </summary>
    Private Sub J03ProcitajFiltere()
        Dim arstrIDFiltera() As String
        Dim strSve As String
        Dim intDuzinaNiza As Short
        Dim saSegmenti() As String
        Dim saVektori() As String
        Dim intSegmenti As Short
        Dim strIsprekidanaCrta As String
        Dim strSePodeli As String
        Dim strTemp1 As String
        Dim strTempKodni As String
        Dim saKodni() As String
        Dim intRedniBrojUlaza As Short
        Dim i As Short
        Dim j As Short
        Dim varIDFiltera As Integer
        Dim strFilteri As String
        Dim intBrojFiltera As Short
        strSePodeli = Chr(167)
        strIsprekidanaCrta = Chr(166)
        strFilteri = IniProcitajString(mstrGovornikSettings, "basics", "filter")

        arstrIDFiltera = Split(strFilteri, "|")
        intBrojFiltera = UBound(arstrIDFiltera) + 1
        strSve = ProcitajBinarno(mstrFiltersPut, True)
        saSegmenti = Split(strSve, vbCrLf)
        intSegmenti = UBound(saSegmenti)
        If intBrojFiltera > 0 Then
            ReDim marudtPredfilter(intBrojFiltera)
            For j = 1 To intBrojFiltera
                ReDim marudtPredfilter(j).arintUlaz(128)
            Next
        End If
        For i = 1 To intBrojFiltera
            For j = 1 To intSegmenti
                strTemp1 = saSegmenti(j)
                saKodni = Split(strTemp1, strSePodeli)
                varIDFiltera = Val(saKodni(0))
                ' When two lines share an id, the later one overwrites the name and output, and
                ' input slots beyond its own count keep the earlier line's codes.
                If varIDFiltera = Val(arstrIDFiltera(i - 1)) Then
                    With marudtPredfilter(i)
                        .lngID = varIDFiltera  'idfiltera
                        .strIme = saKodni(1)  ' naziv filtera
                        strTempKodni = saKodni(2) 'vektori filtera
                        ' Prefixing a separator puts the first code at index 1 of saVektori,
                        ' matching the 1-based arintUlaz. Unfilled slots stay 0 and end the scan
                        ' in Filtriranje, and the list holds at most 128 codes.
                        strTempKodni = strIsprekidanaCrta & strTempKodni
                        saVektori = Split(strTempKodni, strIsprekidanaCrta)
                        intDuzinaNiza = UBound(saVektori)
                        For intRedniBrojUlaza = 1 To intDuzinaNiza
                            .arintUlaz(intRedniBrojUlaza) = saVektori(intRedniBrojUlaza)
                        Next
                        strTempKodni = saKodni(3)
                        .strIzlaz = strTempKodni
                    End With
                End If
            Next
        Next
        mint1BrojPredfiltera = intBrojFiltera
    End Sub

    Private Sub J04ProcitajGrupe()
        Dim strIsprekidanaCrta As String
        Dim strTemp1 As String
        Dim arstrSaznaci() As String
        Dim intNumberOfLines As Short
        Dim i As Short
        Dim saSegmenti() As String
        strIsprekidanaCrta = Chr(166)
        strTemp1 = mstrGroupsPut
        arstrSaznaci = Split(ProcitajBinarno(strTemp1, True), vbCrLf)
        intNumberOfLines = UBound(arstrSaznaci)
        mintBrojGrupa = intNumberOfLines
        ReDim marudtGrupa(mintBrojGrupa)
        For i = 1 To mintBrojGrupa
            strTemp1 = arstrSaznaci(i)
            saSegmenti = Split(strTemp1, strIsprekidanaCrta)
            marudtGrupa(i).intBrojSlova = Val(saSegmenti(0))
            marudtGrupa(i).strIme = saSegmenti(1)
            marudtGrupa(i).strNiz = saSegmenti(2)
        Next
    End Sub

    Private Sub J05ProcitajPravila()

        Dim strPravila As String
        Dim saPravila() As String
        Dim strSaznakSlova As String
        Dim saSaznakSlova() As String
        Dim intSlova As Short
        Dim intPravila As Short
        Dim i As Short
        Dim j As Short
        strPravila = mstrRulesPut
        strSaznakSlova = ProcitajBinarno(strPravila, True)
        saPravila = Split(strSaznakSlova, vbCrLf & "<<01>>")
        intSlova = UBound(saPravila)
        mintBrojSlova = intSlova
        ReDim marudtSvaPravila1(mintBrojSlova)
        ReDim marintBrojPravila(mintBrojSlova)
        For i = 1 To mintBrojSlova
            strSaznakSlova = saPravila(i)
            saSaznakSlova = Split(strSaznakSlova, vbCrLf)
            intSlova = UBound(saSaznakSlova)
            intPravila = intSlova
            marintBrojPravila(i) = intPravila
            ' A block with no rule lines keeps an unallocated rule array and a count of 0, so
            ' PripremiIzgovor leaves that letter unchanged.
            If intPravila > 0 Then
                ReDim marudtSvaPravila1(i).arudtPravila(intPravila)
                For j = 1 To intPravila
                    strSaznakSlova = saSaznakSlova(j)
                    marudtSvaPravila1(i).arudtPravila(j).arstrPravilo = Split(strSaznakSlova, "|")
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up a word in the dictionary. It returns 0 when nothing matches, 4 when a segment entry
    ''' matched (possibly rewriting strRec), or the numeric code of an exact whole-word entry;
    ''' RecUSlova adds the result into the word's flags. Words longer than 16 characters are not
    ''' looked up.
    ''' </summary>
    Private Function Recnik(ByRef strRec As String) As Short
        Dim intDuzinaReci As Short
        Dim i As Short, j As Short, k As Short
        Dim intZaCikluse As Short
        Dim strPocetnoSlovo As String
        Dim intPozicija As Short
        Dim strIzlazniSegment As String
        Dim strIzvorniUkljucenTekst As String
        Dim arstrNiz() As String
        Dim insPozicijaUNizu As Integer
        Dim intPomerajObradeKraja As Short
        Dim arstrOstatak() As String
        Dim strOstatak As String
        Dim intKolonaBroja As Short
        Dim strNovaRec As String
        Dim intPomerajUReci As Short
        Dim intLenDict As Short
        intDuzinaReci = Len(strRec)

        If intDuzinaReci > 16 Then
            Exit Function
        ElseIf intDuzinaReci > 3 Then ' VAZNO: DUZINA REC RECNIKA OD israBLE
            ' The start offsets tried are all of them for words of up to 3 characters, and
            ' otherwise half the length plus one, for example 6 for a 10-character word.
            intZaCikluse = Int(intDuzinaReci / 2) + 1
        Else
            intZaCikluse = intDuzinaReci
        End If
        For i = 1 To intZaCikluse
            strOstatak = stringChopLeft(strRec, i - 1)
            strPocetnoSlovo = Left(strOstatak, 1)
            ' The character at the current offset picks the block, and the lists are scanned from
            ' the remaining length down to 1.
            intPozicija = InStr(gstrNizSlova, strPocetnoSlovo)
            If intPozicija = 0 Then
                Continue For
            End If
            For j = intDuzinaReci - i + 1 To 1 Step -1
                arstrNiz = Split(garudtRecnik(intPozicija).arstrRSlovo(j), vbCrLf)
                ' The first and last elements of a list are skipped, so a list is expected to
                ' start and end with a line break; an empty list is passed over.
                intLenDict = UBound(arstrNiz) - 1
                If intLenDict = 0 Then
                    'ako nema reci te duzine vratice se na manju duzinu
                    Continue For
                End If
                For k = 1 To intLenDict
                    strIzvorniUkljucenTekst = arstrNiz(k)
                    ' An entry reads segment, one digit, "=", then fields; "abc2=..." means
                    ' segment "abc" expected at position 2 of the word.
                    insPozicijaUNizu = InStr(strIzvorniUkljucenTekst, "=")
                    strIzlazniSegment = Left(strIzvorniUkljucenTekst, insPozicijaUNizu - 2)
                    intPomerajObradeKraja = Val(Mid(strIzvorniUkljucenTekst, insPozicijaUNizu - 1, 1))
                    strOstatak = stringChopLeft(strIzvorniUkljucenTekst, insPozicijaUNizu)
                    arstrOstatak = Split(strOstatak, "|")
                    ' When field 0 is 0 and more fields follow, the segment's first occurrence
                    ' must be at the given position, and a positive field 1 passes fields 1, 2 and
                    ' 3 to ZamenaSegmentaReci to rewrite the word. With no further fields, an
                    ' exact match replaces the whole word with everything after "=".
                    If Val(arstrOstatak(0)) = 0 Then
                        If UBound(arstrOstatak) > 0 Then
                            If InStr(strRec, strIzlazniSegment) = intPomerajObradeKraja Then
                                intKolonaBroja = Val(arstrOstatak(1))
                                If intKolonaBroja > 0 Then
                                    intPomerajUReci = Val(arstrOstatak(2))
                                    strNovaRec = arstrOstatak(3)
                                    strRec = ZamenaSegmentaReci(strRec, intKolonaBroja, intPomerajUReci, strNovaRec)
                                End If
                                Recnik = 4
                                Exit Function
                            End If
                        Else
                            If StrComp(strIzlazniSegment, strRec) = 0 Then
                                Recnik = 4
                                strRec = strOstatak
                                Exit Function
                            End If
                        End If
                    Else
                        ' A nonzero field 0 is returned as the code, but only when the whole word
                        ' matches exactly.
                        If StrComp(strIzlazniSegment, strRec) = 0 Then
                            Recnik = Val(arstrOstatak(0))
                            Exit Function
                        End If
                    End If
                Next k
            Next j

        Next i
    End Function

    ''' <summary>
    ''' Turns a key code into text to speak: a typed character with a case marker, a fixed symbol, a
    ''' keypad character, or the modifier names followed by strImeTastera. A dblVerzija of 800000 or
    ''' more selects the newer bit layout for the modifier flags, and the low byte is the key number
    ''' that indexes the layout strings. Returns "" for gintError other than 0 or 20.
    ''' </summary>
    Public Function ImeTastera(ByRef dblTaster As Double, ByRef strImeTastera As String, ByRef strTastatura As String, ByRef dblVerzija As Double) As String
        Dim blnAlt As Boolean
        Dim blnControl As Boolean
        Dim blnCapsLock As Boolean
        Dim blnShift As Boolean
        Dim blnTouch As Boolean
        Dim blnDiple As Boolean
        Dim blnNumlock As Boolean
        Dim blnScroll As Boolean
        Dim blnNumlockTaster As Boolean
        Dim blnScrollTaster As Boolean
        Dim blnCapsLockTaster As Boolean
        Dim lngIDTastature As Integer
        Dim varBrojTH As Short
        Dim varStatusTastature1 As Short
        Dim strPodesavanja As String
        Dim strTemp As String
        Dim strSimbol As String
        Dim strSimbolSaShiftom As String
        Dim intBrojTaste As Short
        Dim strRezultat As String
        strPodesavanja = ""
        strRezultat = ""
        Select Case gintError
            Case 0, 20
            Case Else
                ImeTastera = ""
                Exit Function
        End Select
        If dblVerzija >= 800000 Then
            blnAlt = (dblTaster And &H101000) > 0 ' - ali kad ima numller isto pali
            blnControl = (dblTaster And &H500) > 0
            blnDiple = (dblTaster And &H3000000) > 0
            blnShift = (dblTaster And &HE00000) > 0
            blnTouch = (dblTaster And &H20000) > 0
        Else
            blnAlt = (dblTaster And &H80800) > 0 ' - ali kad ima numller isto pali
            blnControl = (dblTaster And &H300) > 0
            blnDiple = (dblTaster And &H1800000) > 0
            blnShift = (dblTaster And &H300000) > 0
            blnTouch = (dblTaster And &H10000) > 0
        End If
        blnNumlockTaster = (dblTaster And &H40000000) > 0 'ali to hvata samo ako je update
        blnScrollTaster = (dblTaster And &H40000000) > 0 'ali to hvata samo ako je update
        blnCapsLockTaster = (dblTaster And &H40000000) > 0 'ali to hvata samo ako je update
        ' The low bit of GetKeyState is the lock key's toggle state.
        blnCapsLock = GetKeyState(Keys.CapsLock) And 1 'caps lock
        blnNumlock = GetKeyState(Keys.NumLock) And 1 'num lock
        blnScroll = GetKeyState(Keys.Scroll) And 1 'scroll lock
        ' A code whose low byte is 30, for example, selects character 30 of the layout strings.
        intBrojTaste = CShort(CLng(dblTaster) And &HFF)
        If blnAlt Then
            strPodesavanja = strPodesavanja & "Alt "
        End If
        If blnControl Then
            strPodesavanja = strPodesavanja & "Control "
        End If
        If blnShift Then
            strPodesavanja = strPodesavanja & "Shift "
        End If
        If blnDiple Then
            strPodesavanja = strPodesavanja & "Windows "
        End If
        ' The layout is found by comparing the id from TastaturaBroj with the loaded ids, and
        ' layout 1 is used when none matches.
        lngIDTastature = TastaturaBroj(strTastatura)
        varStatusTastature1 = 1
        For varBrojTH = 1 To mint1BrojTastatura
            If lngIDTastature = marudtTastature1(varBrojTH).lngIDTastature Then
                varStatusTastature1 = varBrojTH
                Exit For
            End If
        Next
        ' Alt plus Control on a layout other than the first gives fixed symbols for seven keys;
        ' other keys fall through to the checks below.
        If blnAlt And blnControl Then
            If varStatusTastature1 > 1 Then
                Select Case intBrojTaste
                    'ENTER I ESC NEMA
                    Case 16 'Q
                        strRezultat = "\"
                    Case 17 'W
                        strRezultat = "|"
                    Case 33 'F
                        strRezultat = "["
                    Case 34 'G
                        strRezultat = "]"
                    Case 47 'V
                        strRezultat = "@"
                    Case 48 'B
                        strRezultat = "{"
                    Case 49 'N
                        strRezultat = "}"
                End Select
            End If
        ElseIf strPodesavanja = "" Or strPodesavanja = "Shift " Then 'nema promene shift 69 - to je num lock 58, 70 scroll 
            ' Key 53 with the flag bit set and NumLock on is read as the keypad slash.
            If intBrojTaste = 53 And blnNumlockTaster And blnNumlock Then
                strRezultat = "/"
            Else
                Select Case intBrojTaste
                    ' Keys 14, 15, 28 and any key above 53 are not looked up in the layout
                    ' strings.
                    Case 14, 15, 28, Is > 53 'backspace, tab i enter pokupljeni
                        strRezultat = ""
                    Case Else
                        strSimbol = Mid(marudtTastature1(varStatusTastature1).strTastaturaBezShifta, intBrojTaste, 1)
                        strSimbolSaShiftom = Mid(marudtTastature1(varStatusTastature1).strTastaturaSaShiftom, intBrojTaste, 1)
                        ' If the shifted character is not the uppercase of the unshifted one, the
                        ' key has a separate symbol and Shift alone decides. For a letter pair,
                        ' CapsLock Xor Shift picks the uppercase, marked by a trailing vbCr, while
                        ' other results end with vbLf. For example, "a"/"A" with both CapsLock and
                        ' Shift on gives "a" plus vbLf.
                        If UCase(strSimbol) <> strSimbolSaShiftom Then
                            strTemp = vbLf
                            If blnShift Then
                                strRezultat = strSimbolSaShiftom
                            Else
                                strRezultat = strSimbol
                            End If
                        Else
                            If blnCapsLock Xor blnShift Then
                                strRezultat = strSimbolSaShiftom
                                strTemp = vbCr
                            Else
                                strRezultat = strSimbol
                                strTemp = vbLf
                            End If
                        End If
                        strRezultat = strRezultat & strTemp
                End Select
                'PODESAVANJA - shift i alt se podrazumevaju
            End If
            If strRezultat <> "" Then
                ImeTastera = strRezultat
            End If
        End If
        'glavna tastatura bez numlocka
        If strRezultat = "" Then
            ' Fallback for keys the layout did not name: 55 is "*" with NumLock unless the scroll
            ' flag is set, and 57 is the modifiers plus the SpaceText symbol. Keys 58, 69 and 70
            ' clear the caller's name, and keys 71 to 83 give keypad characters when no modifier
            ' is held, whatever the NumLock state. Key 93 gives a fixed name.
            Select Case intBrojTaste
                Case 55
                    If blnNumlock Then
                        'PODESAVANJE - izbegava konflikt ako je numlock i aplikacije
                        If blnScrollTaster Then
                            'izbegava konflikt ako je numlock i aplikacije i istovremeno treba reci *-scroll
                            strImeTastera = ""
                        Else
                            'izbegava konflikt ako je numlock i aplikacije i scroll nije pritisnut
                            strRezultat = "*"
                        End If
                    End If
                Case 57
                    strRezultat = strPodesavanja & garstrSimboli(simboli.SpaceText)
                Case 58, 69, 70
                    'izbnjava konflikt bez aplikacije
                    strImeTastera = ""
                Case 71 To 83
                    If strPodesavanja = "" Then
                        Select Case intBrojTaste
                            Case 71
                                strRezultat = "7"
                            Case 72
                                strRezultat = "8"
                            Case 73
                                strRezultat = "9"
                            Case 74
                                strRezultat = "-"
                            Case 75
                                strRezultat = "4"
                            Case 76
                                strRezultat = "5"
                            Case 77
                                strRezultat = "6"
                            Case 78
                                strRezultat = "+"
                            Case 79
                                strRezultat = "1"
                            Case 80
                                strRezultat = "2"
                            Case 81
                                strRezultat = "3"
                            Case 82
                                strRezultat = "0"
                            Case 83
                                strRezultat = "."
                        End Select
                    End If
                Case 93
                    strRezultat = "Aplications "
            End Select
        End If
        ' strImeTastera is ByRef and may have been cleared above, in which case only the modifier
        ' names are returned.
        If strRezultat <> "" Then
            ImeTastera = strRezultat
        Else
            ImeTastera = strPodesavanja & strImeTastera
        End If
    End Function

    ''' <summary>
    ''' Maps a keyboard name to the numeric id used in keyboards.dat by testing substrings in order,
    ''' so a name containing both "latin" and "ril" gets the first id; a name matching none gets
    ''' 1033.
    ''' </summary>
    Private Function TastaturaBroj(ByRef strIme As String) As Integer

        Dim strRez As String
        strRez = LCase(strIme)
        If InStr(strRez, "latin") > 0 Or InStr(strRez, "croatian") > 0 Or InStr(strRez, "hrvat") > 0 Or InStr(strRez, "slovenian") > 0 Then
            TastaturaBroj = 2074
        ElseIf InStr(strRez, "ril") > 0 Then
            TastaturaBroj = 3098
        ElseIf InStr(strRez, "fyro") > 0 Then
            TastaturaBroj = 1071
        Else
            TastaturaBroj = 1033
        End If
    End Function
    Private Function ReciZ1() As Boolean
        ReciZ1 = True
    End Function
    ''' <summary>
    ''' Resolves the data file paths in a fixed order and stops at the first missing one with a
    ''' distinct gintError: 1 for the folder, then 2, 5, 6, 3, 4, 14, 15, 16, 17 and 7 for the files
    ''' as checked. Paths after that point are not set, and gintSpelling is read only when all of
    ''' them exist.
    ''' </summary>
    Private Sub InicijalizacijaBiseraSolo(ByVal strGovornik As String)
        Dim strPut As String
        Dim strFajl As String
        Dim strOvaVerzija As String
        If My.Computer.FileSystem.DirectoryExists(App_Path() & "\language defaults") Then
            EnkriptujTekstove()
        End If
        strPut = App_Path() & "\language settings\settings.ini"
        ' The "version" key of [Solo] in settings.ini selects the subfolder that holds
        ' languages.ini.
        strOvaVerzija = IniProcitajString(strPut, "Solo", "version")
        strPut = App_Path() & "\language settings"
        If Not My.Computer.FileSystem.DirectoryExists(strPut) Then
            gintError = 1
            GoTo IzadjiIzStatika
        End If
        mstrLSPut = strPut
        strPut = App_Path() & "\language settings\Solo\" & strOvaVerzija & "\languages.ini"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 2
            GoTo IzadjiIzStatika
        End If
        mstrGlasSettings = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\settings.ini"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 5
            GoTo IzadjiIzStatika
        End If
        mstrGovornikSettings = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\rules.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 6
            GoTo IzadjiIzStatika
        End If
        mstrRulesPut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\filters.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 3
            GoTo IzadjiIzStatika
        End If
        mstrFiltersPut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\keyboards.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 4
            GoTo IzadjiIzStatika
        End If
        mstrKeyboardsPut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\groups.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 14
            GoTo IzadjiIzStatika
        End If
        mstrGroupsPut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\replaces.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 15
            GoTo IzadjiIzStatika
        End If
        mstrReplacePut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\numbers.ini"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 16
            GoTo IzadjiIzStatika
        End If
        mstrNumbersPut = strPut
        strPut = mstrLSPut & "\languages\" & strGovornik & "\symbols.ini"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 17
            GoTo IzadjiIzStatika
        End If
        mstrSymbolsPut = strPut
        ' The dictionary folder comes from the speaker's "dictfile" key, so several speakers can
        ' point at one dictionary.
        strFajl = IniProcitajString(mstrGovornikSettings, "basics", "dictfile")
        strPut = mstrLSPut & "\languages\" & strFajl & "\dictionary.dat"
        If Not My.Computer.FileSystem.FileExists(strPut) Then
            gintError = 7
            GoTo IzadjiIzStatika
        End If
        mstrDictPath = strPut
        gintSpelling = Val(IniProcitajString(mstrGlasSettings, "settings", "spelling"))
IzadjiIzStatika:
    End Sub
    Private Sub ProcitajSimbole()

        Dim lngIndex As Integer
        Dim intRed As Short
        Dim strVerzijaJezika As String
        Dim strSimboli As String
        strVerzijaJezika = IniProcitajString(mstrGlasSettings, "settings", "glaslanguage")
        strSimboli = IniProcitajSekciju(mstrSymbolsPut, strVerzijaJezika)
        strSimboli = vbCrLf & strSimboli
        garstrSimboli = Split(strSimboli, vbCrLf)
        For intRed = 1 To 18
            lngIndex = InStr(garstrSimboli(intRed), "=")
            ' lngIndex above 1 requires a nonempty key; a line with no "=" or starting with "=" is
            ' kept as it is.
            If lngIndex > 1 Then garstrSimboli(intRed) = stringChopLeft(garstrSimboli(intRed), lngIndex)
        Next
    End Sub

    ' Reading settings
    Private Function GetFisOpcija(ByRef sOpcija As String) As String

        ' Reads a key from [basics] of the speaker's settings.ini; RecUSlova treats the value 1 as
        ' on.
        GetFisOpcija = IniProcitajString(mstrGovornikSettings, "basics", sOpcija)

    End Function

    ' Writing settings
    Private Sub SetFisOpcija(ByRef sOpcija As String, ByRef sVrednost As String)

        Call IniUpisiString(mstrGovornikSettings, "basics", sOpcija, sVrednost)

    End Sub

    Private Sub ProcitajDirektneZamene()
        Dim arstrLinije() As String
        Dim lngLinija As Integer
        Dim strLinija As String
        Dim strTekst As String
        Dim lngBrojLinija As Integer

        strTekst = mstrReplacePut
        strTekst = ProcitajBinarno(strTekst, True)
        arstrLinije = Split(strTekst, vbCrLf)
        lngBrojLinija = UBound(arstrLinije)

        ReDim marstrZamenaDirektnoIz(lngBrojLinija)
        ReDim marstrZamenaDirektnoU(lngBrojLinija)

        For lngLinija = 1 To lngBrojLinija
            strLinija = arstrLinije(lngLinija)
            marstrZamenaDirektnoIz(lngLinija) = StringSegment(strLinija, "=", 1)
            marstrZamenaDirektnoU(lngLinija) = StringSegment(strLinija, "=", 2)
        Next

        mlngBrojZamena = lngBrojLinija

    End Sub

    ''' <summary>
    ''' Applies the direct replacements in file order, each one to the result of the previous. The
    ''' surrounding spaces let a pattern such as " x " match whole words at the start and end of the
    ''' text, and they are removed again afterwards.
    ''' </summary>
    Private Sub IzvrsiDirektneZamene(ByRef strText As String)
        Dim lngZamena As Integer

        strText = " " & strText & " "
        For lngZamena = 1 To mlngBrojZamena
            strText = Replace(strText, marstrZamenaDirektnoIz(lngZamena), marstrZamenaDirektnoU(lngZamena))
        Next
        strText = stringChopLeft(strText, 1)
        strText = stringChopRight(strText, 1)

    End Sub


End Class
