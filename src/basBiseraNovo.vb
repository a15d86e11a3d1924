' Keyboard echo and text preparation for a speech program. ObradaZvukom turns one typed character,
' or the word razmak, into a lowercase Cyrillic key with LatinicaUCirilicu. It finds that key's
' wave name in keyboard.dat through VrednostZaKljuc and plays it through Zvuk, but only while the
' shared gintSpelling flag from basFistra is 1. The two Zamena functions rebuild a word character
' by character, and BiseraZastoj rewrites punctuation in the caller's own string into pause
' markers.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module basBiseraNovo


    Public Sub Zvuk(ByRef strFajl As String, Optional ByRef intNacin As Object = 1)
        sndPlaySound(strFajl, intNacin)
    End Sub

    ''' <summary>
    ''' Returns the value of the first CRLF-separated line that starts with the key plus one space,
    ''' or an empty string if none does. With key "a", the line "a 12" matches at position 1 and
    ''' goes to stringChopLeft with length 2, while "ab 3" does not match.
    ''' </summary>
    Public Function VrednostZaKljuc(ByRef strFajl As String, ByRef strKljuc As String) As String

        Dim intI As Integer
        Dim rdr As Integer
        Dim strLin, strTxt As String
        Dim strKljucRazmak As String
        Dim stra() As String

        strTxt = TekstIzFajla(strFajl)

        stra = Split(strTxt, Chr(13) + Chr(10))

        rdr = UBound(stra)
        strKljucRazmak = strKljuc & " "

        For intI = 0 To rdr
            strLin = stra(intI)

            If InStr(strLin, strKljucRazmak) = 1 Then
                VrednostZaKljuc = stringChopLeft(strLin, Len(strKljucRazmak))
                Exit Function
            End If
        Next intI

        VrednostZaKljuc = ""

    End Function

    Public Function ObradaZvukom(ByRef strTekst As String, ByRef intNacin As Short) As Boolean
        'kada se pritisne taster, ova funkcija omogucava zvucnu obradu za istaknuta slova.

        Dim strKeyboardDatafile As String
        Dim strDir, strTemp, strCurrLetter, strFile As String

        If gintSpelling <> 1 Then
            ObradaZvukom = False
            Exit Function
        End If

        ' Only modes 28 and 280 play sounds, and the mode number becomes the subfolder, so mode 28
        ' reads ...\keyboard\28\<value>.wav.
        Select Case intNacin
            Case 28, 280
            Case Else
                ObradaZvukom = False
                Exit Function
        End Select

        If (Len(strTekst) <> 1) AndAlso strTekst <> "razmak" Then
            ObradaZvukom = False
            Exit Function
        End If

        strDir = App_Path() & "\language settings\sounds\keyboard"
        strKeyboardDatafile = App_Path() & "\language settings\sounds\keyboard\keyboard.dat"

        strFile = strDir & "\" & VB6.Format(intNacin)

        ' Keys in keyboard.dat are lowercase Cyrillic, so "Š" becomes "ш" and "razmak" becomes
        ' "размак" before the lookup.
        strCurrLetter = LatinicaUCirilicu(strTekst)
        strCurrLetter = LCase(strCurrLetter)

        strTemp = VrednostZaKljuc(strKeyboardDatafile, strCurrLetter)

        If strTemp = "" Then
            ObradaZvukom = False
            Exit Function
        End If

        strFile = strFile & "\" & strTemp & ".wav"

        Zvuk(strFile)

        ObradaZvukom = True

    End Function

    ''' <summary>
    ''' Serbian Latin to Cyrillic: lj, nj and dž go first, then the single letters; case is kept.
    ''' </summary>
    Public Function LatinicaUCirilicu(ByRef strTekst As String) As String
        Dim arstrDvoslovi() As String = Split("lj|nj|dž|Lj|Nj|Dž|LJ|NJ|DŽ", "|")
        Dim strDvosloviCirilica As String = "љњџЉЊЏЉЊЏ"
        Dim strLatinica As String = "abcčćdđefghijklmnoprsštuvzžABCČĆDĐEFGHIJKLMNOPRSŠTUVZŽ"
        Dim strCirilica As String = "абцчћдђефгхијклмнопрсштувзжАБЦЧЋДЂЕФГХИЈКЛМНОПРСШТУВЗЖ"
        Dim strRez As String = strTekst
        Dim intI, intPoz As Integer

        ' Digraphs go first so that "lj" becomes љ instead of л plus ј. The nine digraphs map by
        ' index to strDvosloviCirilica, so "Ljubav" becomes "Љubav" here and "Љубав" after the
        ' letter loop. In that loop each character maps by its position in strLatinica, and
        ' anything else passes through.
        For intI = 0 To UBound(arstrDvoslovi)
            strRez = Replace(strRez, arstrDvoslovi(intI), Mid(strDvosloviCirilica, intI + 1, 1))
        Next
        LatinicaUCirilicu = ""
        For intI = 1 To Len(strRez)
            intPoz = InStr(strLatinica, Mid(strRez, intI, 1))
            If intPoz > 0 Then
                LatinicaUCirilicu &= Mid(strCirilica, intPoz, 1)
            Else
                LatinicaUCirilicu &= Mid(strRez, intI, 1)
            End If
        Next
    End Function

    ''' <summary>
    ''' intPozicija is 1-based, and a lowercase vowel there is replaced by the ChrW character at its
    ''' index in "aeiou", so "kuca" at position 2 takes the fifth. Any other character, or a
    ''' position past the end, returns the word unchanged, and Mid rejects positions below 1.
    ''' </summary>
    Public Function ZamenaDugimSamoglasnikom(ByRef strRec As String, ByRef intPozicija As Short) As String
        Dim i, intDuzinaReci, intLokacijaSamoglasnika As Short
        Dim strRez, strTemp, strVowel, strBigVowel As String
        strRez = ""
        strVowel = "aeiou"
        strBigVowel = ChrW(225) + ChrW(233) + ChrW(237) + ChrW(243) + ChrW(250)
        intDuzinaReci = Len(strRec)

        strTemp = Mid(strRec, intPozicija, 1)
        intLokacijaSamoglasnika = InStr(strVowel, strTemp)
        If intLokacijaSamoglasnika < 1 Then
            ZamenaDugimSamoglasnikom = strRec
            Exit Function
        End If

        strBigVowel = Mid(strBigVowel, intLokacijaSamoglasnika, 1)

        For i = 1 To intDuzinaReci
            strTemp = Mid(strRec, i, 1)
            If i = intPozicija Then strTemp = strBigVowel
            strRez = strRez + strTemp
        Next

        ZamenaDugimSamoglasnikom = strRez

    End Function


    ''' <summary>
    ''' The segment's first character becomes a single space, the rest are dropped, and then every
    ''' space becomes strZamena. With "kuca", position 2, length 2 and "lj", the loop builds "k a"
    ''' and the result is "klja". A length of 0 changes nothing. Spaces already in the word are
    ''' replaced too, and a space before the segment suppresses the placeholder.
    ''' </summary>
    Public Function ZamenaSegmentaReci(ByRef strRec As String, ByRef intPozicija As Short, ByRef intDuzinaSegmenta As Short, ByRef strZamena As String) As String
        Dim strRez As String
        Dim strTemp As String
        Dim intPocetak, intKraj As Short
        Dim intI, intDuzinaReci As Short

        strRez = ""
        intPocetak = intPozicija
        intKraj = intPocetak + intDuzinaSegmenta - 1
        intDuzinaReci = Len(strRec)

        For intI = 1 To intDuzinaReci
            strTemp = Mid(strRec, intI, 1)
            If intI >= intPocetak And intI <= intKraj Then
                If InStr(strRez, " ") < 1 Then strTemp = " " Else strTemp = ""
            End If
            strRez = strRez + strTemp
        Next intI
        strRez = Replace(strRez, " ", strZamena)

        ZamenaSegmentaReci = strRez

    End Function

    Public Sub BiseraZastoj(ByRef strText As String, ByRef intNacin As Short)

        Select Case intNacin
            Case 32, 34
            Case Else
                Exit Sub
        End Select


        If Len(Trim(strText)) <= 1 Then
            Exit Sub
        End If

        ' Order matters because the periods inserted for commas, colons and semicolons are
        ' expanded again by the period step. So "a,b" ends as "a." newline Chr(167) "." newline
        ' newline Chr(167) ",b", while the later steps keep a single marker.
        strText = Replace(strText, ",", "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz zareza u zastoj
        strText = Replace(strText, ":", "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz dve tacke u zastoj
        strText = Replace(strText, ";", "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz tacka zareza u zastoj
        strText = Replace(strText, ".", "." & vbNewLine & Chr(167) & "." & vbNewLine) 'kraj izgovora iz tacke u zastoj
        strText = Replace(strText, "?", "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz znaka pitanja u zastoj
        strText = Replace(strText, "!", "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz uzvicnika u zastoj
        strText = Replace(strText, Chr(183), "." & vbNewLine & Chr(167) & ",") 'kraj izgovora iz srednje tacke u zastoj
    End Sub

End Module
