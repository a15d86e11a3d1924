' Provides string and string-array helpers: reading, locating and removing segments of delimited
' text, testing or finding any of a set of characters or of "|"-separated alternative substrings
' (forward or backward), pulling text out from between start and end markers, two sorts, and
' moving, inserting or deleting items of a string array by index. Option Compare Text makes the =
' and < comparisons, and the InStr, InStrRev and Split calls that omit a compare argument, ignore
' letter case. Positions are 1-based character positions with 0 meaning "not found", and segment
' indexes are 1-based, with negative values counting from the end. The helpers share no state; the
' higher-level ones are built from the lower-level ones, such as StringIzmedju on
' SadrziNekiOdNizova, SadrziNekiOdNizovaRev and DuzinaNadjenogNiza, and the extractors on
' stringChopLeft.
Option Compare Text

Module basStrings
    Public Const glngTest As Integer = 15000

    ''' <summary>
    ''' Keeps the part of the string to the right of the first lngChop characters, or returns ""
    ''' once lngChop reaches the length; e.g. "abcdef" with 2 gives Right(s, 4) = "cdef".
    ''' </summary>
    Public Function stringChopLeft(ByRef strString As String, ByRef lngChop As Integer) As String
        'Odseca lngChop karaktera odlevo
        If strString = "" Then
            stringChopLeft = ""
        ElseIf lngChop < Len(strString) Then
            stringChopLeft = Right(strString, Len(strString) - lngChop)
        Else
            stringChopLeft = ""
        End If
    End Function
    ''' <summary>
    ''' Keeps everything except the last lngChop characters; e.g. "abcdef" with 2 gives Left(s, 4) =
    ''' "abcd". An empty input returns "" before any length arithmetic is done.
    ''' </summary>
    Public Function stringChopRight(ByRef strString As String, ByRef lngChop As Integer) As String
        'Odseca lngChop karaktera odesno
        If strString = "" Then
            stringChopRight = ""
        Else
            stringChopRight = Left(strString, Len(strString) - lngChop)
        End If
    End Function
    ''' <summary>
    ''' Returns one segment by 1-based index, where negative indexes count from the end. For
    ''' example, "a;b;c" with -1 gives intBroj = 3, so it reads element 3 + -1 = 2, "c". Empty text,
    ''' index 0 or an index beyond the segment count returns "".
    ''' </summary>
    Public Function StringSegment(ByRef strString As String, ByRef strDelimiter As String, ByRef intIndex As Short) As String
        Dim varSegmenti() As String
        Dim intBroj As Short
        If strString = "" Then
            StringSegment = ""
            Exit Function
        End If
        varSegmenti = Split(strString, strDelimiter)
        intBroj = UBound(varSegmenti) + 1
        If intIndex = 0 Or Math.Abs(intIndex) > intBroj Then
            StringSegment = ""
        ElseIf intIndex < 0 Then
            StringSegment = varSegmenti(intBroj + intIndex)
        Else
            StringSegment = varSegmenti(intIndex - 1)
        End If
    End Function
    ''' <summary>
    ''' Empty segments are counted too, so "a;;b" has 3 segments.
    ''' </summary>
    Public Function StringSegmentCount(ByRef strString As String, ByRef strDelimiter As String) As Short
        Dim varSegmenti() As String
        Dim intBroj As Short
        varSegmenti = Split(strString, strDelimiter)
        intBroj = UBound(varSegmenti) + 1
        StringSegmentCount = intBroj
    End Function
    ''' <summary>
    ''' Returns the 1-based index of the first segment equal to strSegment, or 0 when there is no
    ''' match.
    ''' </summary>
    Public Function StringSegmentIndex(ByRef strString As String, ByRef strSegment As String, ByRef strDelimiter As String) As Short
        Dim intFind As Integer
        Dim strTmp As String
        ' Wrapping the text in delimiters lets the first and last segments match as whole
        ' segments, just like the inner ones.
        strTmp = strDelimiter & strString & strDelimiter
        intFind = InStr(strTmp, strDelimiter & strSegment & strDelimiter)
        If intFind > 0 Then
            ' Cutting just after the delimiter that precedes the match and counting the pieces
            ' gives the index. For "a;b;c" and "b", the match is at 3 in ";a;b;c;", Left gives
            ' ";a;", which splits into 3 pieces, and 3 - 1 = 2.
            strTmp = Left(strTmp, intFind)
            StringSegmentIndex = StringSegmentCount(strTmp, strDelimiter) - 1
        Else
            StringSegmentIndex = 0
        End If
    End Function
    ''' <summary>
    ''' Selection sort over values(min) to values(max), both bounds inclusive. Each pass finds the
    ''' smallest remaining value and swaps it into position i, so at most one swap is made per
    ''' position.
    ''' </summary>
    Public Sub StringSort(ByRef values() As String, ByVal min As Integer, ByVal max As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim itmp As Integer
        Dim word As String

        For i = min To max - 1
            word = values(i)
            itmp = i
            For j = i + 1 To max
                ' Under Option Compare Text, strings that differ only in case compare as equal, so
                ' their relative order is left as the scan finds it.
                If values(j) < word Then
                    word = values(j)
                    itmp = j
                End If
            Next j

            If itmp <> i Then
                values(itmp) = values(i)
                values(i) = word
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Case-insensitive equality test, done by lowercasing both sides before comparing.
    ''' </summary>
    Public Function StringoviJednaki(ByRef s1 As String, ByRef s2 As String) As Boolean
        If LCase(s1) = LCase(s2) Then
            StringoviJednaki = True
        Else
            StringoviJednaki = False
        End If
    End Function
    ''' <summary>
    ''' Recursive quicksort of arstrLista(L) to arstrLista(R), both bounds inclusive, around the
    ''' middle element. The i &lt; R and j &gt; L guards keep the inner scans inside the range.
    ''' After partitioning, the two sides (L..j and i..R) are each sorted by a further call.
    ''' </summary>
    Public Sub SortirajStringove(ByRef arstrLista() As String, ByRef L As Integer, ByRef R As Integer)
        Dim X
        Dim Temp
        Dim i As Integer
        Dim j As Integer

        i = L
        j = R
        ' The / operator gives a fractional value that is rounded on its implicit conversion to an
        ' index; for example L = 0, R = 3 gives 1.5, which selects element 2.
        X = arstrLista((L + R) / 2)
        Do While i <= j
            Do While arstrLista(i) < X And i < R
                i = i + 1
            Loop
            Do While X < arstrLista(j) And j > L
                j = j - 1
            Loop
            If i <= j Then
                Temp = arstrLista(i)
                arstrLista(i) = arstrLista(j)
                arstrLista(j) = Temp
                i = i + 1
                j = j - 1
            End If
        Loop

        If L < j Then
            SortirajStringove(arstrLista, L, j)
        End If
        If i < R Then
            SortirajStringove(arstrLista, i, R)
        End If
    End Sub
    ''' <summary>
    ''' Returns the text with one segment removed, using the same 1-based or negative-from-end index
    ''' as StringSegment. An index of 0 or one out of range returns the text unchanged.
    ''' </summary>
    Public Function UkloniSegment(ByRef strString As String, ByRef strDelimiter As String, ByRef intIndex As Short) As String
        'Uklanja segment i kod praznih segmenata
        Dim varText() As String
        Dim strTmp As String
        Dim i As Short
        Dim intMax As Short

        strTmp = ""
        varText = Split(strString, strDelimiter)
        intMax = UBound(varText)

        ' Because intIndex is ByRef, both the negative and the positive branches leave the
        ' caller's variable holding the converted 0-based index.
        Select Case intIndex
            Case 0
                UkloniSegment = strString
                Exit Function
            Case Is < 0
                ' Converts a count-from-end index to 0-based; e.g. for "a;b;c" (intMax 2), -1
                ' gives 2 + 1 - 1 = 2.
                intIndex = intMax + 1 + intIndex
                If intIndex < 0 Then
                    UkloniSegment = strString
                    Exit Function
                End If
            Case Is > 0
                intIndex = intIndex - 1
                If intIndex > intMax Then
                    UkloniSegment = strString
                    Exit Function
                End If
        End Select


        ' Rebuilds the result by prefixing each kept segment with the delimiter: first the
        ' segments before the removed one, then those after it. Each segment is read again through
        ' StringSegment, which splits the text on each call.
        For i = 0 To intIndex - 1
            strTmp = strTmp & strDelimiter & StringSegment(strString, strDelimiter, i + 1)
        Next i

        For i = intIndex + 1 To intMax
            strTmp = strTmp & strDelimiter & StringSegment(strString, strDelimiter, i + 1)
        Next i

        ' Drops one leading character, the delimiter added before the first kept segment. When the
        ' only kept segment is empty, as when removing segment 1 of "a;", strTmp is ";" and
        ' becomes "".
        If strTmp <> "" Then
            strTmp = stringChopLeft(strTmp, 1)
        End If

        UkloniSegment = strTmp
    End Function
    ''' <summary>
    ''' Tests only the first character of strText against the character set strZnakovi.
    ''' </summary>
    Public Function PocinjeNekimOdZnakova(ByRef strText As String, ByRef strZnakovi As String) As Boolean
        'Vraca true ako tekst pocinje nekim od karaktera u nizu strZnakovi
        Dim strTmp As String

        strTmp = strZnakovi
        ' For an empty strText, Left gives "", and InStr finds an empty string at position 1, so
        ' the result is True whenever strZnakovi is not empty.
        If InStr(strTmp, Left(strText, 1)) > 0 Then
            PocinjeNekimOdZnakova = True
        Else
            PocinjeNekimOdZnakova = False
        End If
    End Function
    ''' <summary>
    ''' Checks each alternative in order and stops at the first one that the text starts with.
    ''' </summary>
    Public Function PocinjeNekimOdNizova(ByRef strText As String, ByRef strNizovi As String) As Boolean
        'Vraca true ako tekst pocinje nekim podstringom
        'podstringovi su ogranicheni |
        Dim strTmp() As String
        Dim i As Integer

        strTmp = Split(strNizovi, "|")
        For i = 0 To UBound(strTmp)
            ' InStr = 1 means the alternative starts at the first character. An empty alternative,
            ' as in "a||b", also yields 1 and so matches any non-empty text.
            If InStr(strText, strTmp(i)) = 1 Then
                PocinjeNekimOdNizova = True
                Exit Function
            End If
        Next i
        PocinjeNekimOdNizova = False
    End Function
    ''' <summary>
    ''' Tests only the last character of strText against the character set, with the same empty-text
    ''' behaviour as PocinjeNekimOdZnakova.
    ''' </summary>
    Public Function ZavrsavaNekimOdZnakova(ByRef strText As String, ByRef strZnakovi As String) As Boolean
        'Vraca true ako tekst zavrsava nekim od karaktera u nizu strZnakovi
        Dim strTmp As String

        strTmp = strZnakovi
        If InStr(strTmp, Right(strText, 1)) > 0 Then
            ZavrsavaNekimOdZnakova = True
        Else
            ZavrsavaNekimOdZnakova = False
        End If
    End Function
    Public Function ZavrsavaNekimOdNizova(ByRef strText As String, ByRef strNizovi As String) As Boolean
        'Vraca true ako tekst zavrsava nekim podstringom
        'podstringovi su ogranicheni |
        Dim strTmp() As String
        Dim i As Integer
        Dim lngDuz As Integer
        Dim lngS As Integer
        Dim strS As String

        lngS = Len(strText)
        strTmp = Split(strNizovi, "|")
        For i = 0 To UBound(strTmp)
            strS = strTmp(i)
            lngDuz = Len(strS)
            ' The last occurrence must begin exactly where an alternative of that length would end
            ' the text; e.g. "file.txt" and "txt" gives 8 - 3 + 1 = 6, which matches InStrRev. The
            ' length check rejects alternatives longer than the text.
            If lngDuz <= lngS And InStrRev(strText, strS) = lngS - lngDuz + 1 Then
                ZavrsavaNekimOdNizova = True
                Exit Function
            End If
        Next i
        ZavrsavaNekimOdNizova = False
    End Function

    ''' <summary>
    ''' Scans character by character from lngStart up to the end. An empty text, or lngStart outside
    ''' 1 to the length, exits with the default 0. For example, "a,b;c" with ";," from 3 returns 4.
    ''' </summary>
    Public Function SadrziNekiOdZnakova(ByRef strText As String, ByRef strZnakovi As String, Optional ByRef lngStart As Integer = 1) As Integer
        'Vraca poziciju prvog znaka iz niza strZnakovi koji se javlja u tekstu strText nakon pozicije lngStart
        'Ako nema znaka, vraca 0
        Dim strTmp As String
        Dim lngDuz As Integer
        Dim i As Integer

        strTmp = strZnakovi
        lngDuz = Len(strText)
        If lngDuz = 0 Then Exit Function
        If lngStart > lngDuz Then Exit Function
        If lngStart < 1 Then Exit Function

        For i = lngStart To lngDuz
            If InStr(strTmp, Mid(strText, i, 1)) > 0 Then
                SadrziNekiOdZnakova = i
                Exit Function
            End If
        Next i

        SadrziNekiOdZnakova = 0
    End Function

    ''' <summary>
    ''' Searches for every alternative from lngStart and keeps the lowest position found, so the
    ''' result is the earliest match, whichever alternative it belongs to. For example, "x=1;y" with
    ''' ";|=" returns 2.
    ''' </summary>
    Public Function SadrziNekiOdNizova(ByRef strText As String, ByRef strNizovi As String, Optional ByRef lngStart As Integer = 1) As Integer
        'Vraca poziciju prvog podstringa iz niza strNizovi koji se javlja u tekstu strText nakon pozicije lngStart
        'Ako nema podstringa, vraca 0
        'Podstringovi su ograniceni karakterom |
        Dim strTmp() As String
        Dim lngDuz As Integer
        Dim lngMin As Integer
        Dim lngPodString As Integer
        Dim i As Integer

        lngDuz = Len(strText)
        If lngDuz = 0 Then Exit Function
        If lngStart > lngDuz Then Exit Function
        If lngStart < 1 Then Exit Function

        strTmp = Split(strNizovi, "|")
        ' Length + 1 serves as the "nothing found" value, because no real match can start there.
        lngMin = lngDuz + 1
        For i = 0 To UBound(strTmp)
            ' An empty alternative is found at lngStart itself, so it makes the result equal to
            ' lngStart.
            lngPodString = InStr(lngStart, strText, strTmp(i))
            If lngPodString > 0 Then
                If lngPodString < lngMin Then
                    lngMin = lngPodString
                End If
            End If
        Next i

        If lngMin <= lngDuz Then
            SadrziNekiOdNizova = lngMin
        Else
            SadrziNekiOdNizova = 0
        End If
    End Function


    ''' <summary>
    ''' Backward version of SadrziNekiOdZnakova: it scans from lngStart down to 1 and returns the
    ''' first hit, which is the rightmost matching character at or before lngStart.
    ''' </summary>
    Public Function SadrziNekiOdZnakovaRev(ByRef strText As String, ByRef strZnakovi As String, Optional ByRef lngStart As Integer = 0) As Integer
        'Vraca poziciju prvog znaka iz niza strZnakovi koji se javlja u tekstu strText unazad OD pozicije lngStart
        'Ako nema znaka, vraca 0
        Dim strTmp As String
        Dim lngDuz As Integer
        Dim i As Integer

        strTmp = strZnakovi
        lngDuz = Len(strText)
        If lngDuz = 0 Then Exit Function
        ' lngStart 0 (the default) means "start at the last character". A negative value or one
        ' past the length returns 0.
        Select Case lngStart
            Case 0
                lngStart = lngDuz
            Case Is > lngDuz, Is < 0
                Exit Function
        End Select

        For i = lngStart To 1 Step -1
            If InStr(strTmp, Mid(strText, i, 1)) > 0 Then
                SadrziNekiOdZnakovaRev = i
                Exit Function
            End If
        Next i

        SadrziNekiOdZnakovaRev = 0
    End Function

    ''' <summary>
    ''' Backward counterpart of SadrziNekiOdNizova, with the same lngStart rules as
    ''' SadrziNekiOdZnakovaRev. It takes the largest position among the backward matches of each
    ''' alternative, so the match nearest to lngStart wins.
    ''' </summary>
    Public Function SadrziNekiOdNizovaRev(ByRef strText As String, ByRef strNizovi As String, Optional ByRef lngStart As Integer = 0) As Integer
        'Vraca poziciju prvog podstringa iz niza strNizovi koji se javlja u tekstu strText unazad OD pozicije lngStart
        'Ako nema podstringa, vraca 0
        'Podstringovi su unutar niza razdvojeni karakterom |
        Dim strTmp() As String
        Dim lngDuz As Integer
        Dim lngMax As Integer
        Dim lngPodString As Integer
        Dim i As Integer
        Dim lngGranica As Integer

        lngDuz = Len(strText)
        If lngDuz = 0 Then Exit Function
        Select Case lngStart
            Case 0
                lngStart = lngDuz
            Case Is > lngDuz, Is < 0
                Exit Function
        End Select

        strTmp = Split(strNizovi, "|")
        lngGranica = UBound(strTmp)
        lngMax = 0
        For i = 0 To lngGranica
            ' InStrRev searches backward from lngStart and returns the 1-based position where the
            ' match begins.
            lngPodString = InStrRev(strText, strTmp(i), lngStart)
            If lngPodString > 0 Then
                If lngPodString > lngMax Then
                    lngMax = lngPodString
                End If
            End If
        Next i

        If lngMax > 0 Then
            SadrziNekiOdNizovaRev = lngMax
        Else
            SadrziNekiOdNizovaRev = 0
        End If
    End Function
    ''' <summary>
    ''' True as soon as any character of strTekst appears in strKarakteri. An empty text is False.
    ''' </summary>
    Public Function StringSadrzi(ByRef strTekst As String, ByRef strKarakteri As String) As Boolean
        Dim shtI As Short

        For shtI = 1 To Len(strTekst)
            If InStr(strKarakteri, Mid(strTekst, shtI, 1)) > 0 Then
                StringSadrzi = True
                Exit Function
            End If
        Next shtI
        StringSadrzi = False
    End Function
    ''' <summary>
    ''' Collects every piece of text found between strPocetak and the next strKraj. Each piece is
    ''' followed by strRazdvoj, including the last one. For example,
    ''' "&lt;a&gt;1&lt;/a&gt;&lt;a&gt;2&lt;/a&gt;" with "&lt;a&gt;" and "&lt;/a&gt;" gives "1",
    ''' separator, "2", separator.
    ''' </summary>
    Public Function IzdvojDeloveTeksta(ByRef strText As String, ByRef strPocetak As String, _
                                       ByRef strKraj As String, Optional ByRef strRazdvoj As String = "") As String
        Dim lngStartPos1 As Integer
        Dim lngStartPos2 As Integer
        Dim strTmp As String
        Dim strOut As String

        strOut = ""
        strTmp = strText
        ' strRazdvoj is ByRef, so a caller that passes a variable holding "" gets the default
        ' separator written back into it.
        If strRazdvoj = "" Then strRazdvoj = vbCrLf & "***" & vbCrLf

        Do
            lngStartPos1 = InStr(strTmp, strPocetak)
            If lngStartPos1 > 0 Then
                ' Only the text through the start marker is cut off, not the piece or the end
                ' marker. The next pass therefore searches from just after this start marker, and
                ' a start marker with no end marker after it is skipped, not returned.
                strTmp = stringChopLeft(strTmp, lngStartPos1 + Len(strPocetak) - 1)
                lngStartPos2 = InStr(strTmp, strKraj)
                If lngStartPos2 > 0 Then
                    strOut = strOut & Left(strTmp, lngStartPos2 - 1) & strRazdvoj
                End If
            Else
                Exit Do
            End If
        Loop

        IzdvojDeloveTeksta = strOut
    End Function
    ''' <summary>
    ''' Returns the first text between strPocetak and strKraj. Because strText is ByRef, it also
    ''' consumes the caller's text, which is how repeated calls walk forward through it.
    ''' </summary>
    Public Function IzdvojDeoTeksta(ByRef strText As String, ByRef strPocetak As String, _
                                    ByRef strKraj As String) As String
        Dim lngStartPos1 As Integer
        Dim lngStartPos2 As Integer
        Dim strOut As String

        strOut = ""
        lngStartPos1 = InStr(strText, strPocetak)
        If lngStartPos1 > 0 Then
            ' Once the start marker is found, the caller's text loses everything through that
            ' marker, even when no end marker follows; in that case the function returns "".
            strText = stringChopLeft(strText, lngStartPos1 + Len(strPocetak) - 1)
            lngStartPos2 = InStr(strText, strKraj)
            If lngStartPos2 > 0 Then
                strOut = Left(strText, lngStartPos2 - 1)
                ' Cuts the piece and the end marker, so "x[1]y[2]" with "[" and "]" returns "1"
                ' and leaves "y[2]".
                strText = stringChopLeft(strText, lngStartPos2 + Len(strKraj) - 1)
            End If
        End If

        IzdvojDeoTeksta = strOut
    End Function


    ''' <summary>
    ''' Reads repeating records from a copy of the text. arstrGranice(1) and later entries are
    ''' "start|end" marker pairs, and index 0 is not read. Each record becomes one "|"-joined row;
    ''' e.g. pairs "&lt;n&gt;|&lt;/n&gt;" and "&lt;v&gt;|&lt;/v&gt;" over
    ''' "&lt;n&gt;a&lt;/n&gt;&lt;v&gt;1&lt;/v&gt;&lt;n&gt;b&lt;/n&gt;&lt;v&gt;2&lt;/v&gt;" give rows
    ''' "a|1" and "b|2".
    ''' </summary>
    Public Function IzdvojSegmente(ByRef strText As String, ByRef arstrGranice() As String) As String()
        Dim arstrTmp() As String
        Dim strText2 As String
        Dim lngMax As Integer
        Dim i As Integer
        Dim strBeg As String
        Dim strEnd As String
        Dim strIme As String
        Dim j As Integer

        strText2 = strText
        lngMax = UBound(arstrGranice)
        j = 1
        ' Rows are filled from index 1, so element 0 of the result is never assigned.
        ReDim arstrTmp(j)
        Do
            ReDim Preserve arstrTmp(j)
            For i = 1 To lngMax
                strBeg = StringSegment(arstrGranice(i), "|", 1)
                strEnd = StringSegment(arstrGranice(i), "|", 2)
                strIme = IzdvojDeoTeksta(strText2, strBeg, strEnd)
                If strIme = "" Then
                    ' The first empty extraction (a missing marker, or nothing between the
                    ' markers) ends the loop. It also drops the row in progress, even if some of
                    ' its fields were already found.
                    ReDim Preserve arstrTmp(j - 1)
                    Exit Do
                Else
                    arstrTmp(j) = arstrTmp(j) & strIme & "|"
                End If
                ' Lets pending Windows Forms events run between extractions, which keeps the UI
                ' responsive on long texts.
                Application.DoEvents()
            Next i
            ' Removes the "|" left after the last field of the row.
            arstrTmp(j) = stringChopRight(arstrTmp(j), 1)
            j = j + 1
        Loop

        IzdvojSegmente = arstrTmp
    End Function
    ''' <summary>
    ''' Repeatedly finds an anchor from strStart, a left marker from strLevi and a right marker from
    ''' strDesni (each a "|"-list) and returns the text between the markers, with parts joined by
    ''' "|$". A negative mode searches backward; an absolute value of 2 for a marker mode keeps that
    ''' marker inside the part. For example, "a(12)b(34)" with empty strStart, "(" and ")" and all
    ''' modes 1 returns "12|$34".
    ''' </summary>
    Public Function StringIzmedju(ByRef strText As String, ByRef strStart As String, ByRef intStartNacin As Short, ByRef strLevi As String, ByRef intLeviNacin As Short, ByRef strDesni As String, ByRef intDesniNacin As Short) As String
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim lngDuz As Integer
        Dim strOut As String
        Dim strTmp As String
        Dim strDeo As String
        Dim blnLeviPocetak As Boolean
        Dim blnLeviKraj As Boolean
        Dim blnLeviInvert As Boolean
        Dim blnDesniPocetak As Boolean
        Dim blnDesniInvert As Boolean
        Dim lngDesni As Integer

        ' A negative mode means "search backward". For the left and right markers, an absolute
        ' value of 2 means the marker itself is part of the result.
        blnLeviPocetak = intStartNacin < 0
        blnLeviKraj = intLeviNacin < 0
        blnLeviInvert = Math.Abs(intLeviNacin) = 2
        blnDesniPocetak = intDesniNacin < 0
        blnDesniInvert = Math.Abs(intDesniNacin) = 2

        strOut = ""
        strTmp = strText
        Do
            lngDuz = Len(strTmp)
            If lngDuz = 0 Then Exit Do

            ' An empty strStart uses the first character (forward) or the last character
            ' (backward) as the anchor.
            If blnLeviPocetak = False Then
                If strStart <> "" Then
                    x = SadrziNekiOdNizova(strTmp, strStart, 1)
                Else
                    x = 1
                End If
            ElseIf blnLeviPocetak = True Then
                If strStart <> "" Then
                    x = SadrziNekiOdNizovaRev(strTmp, strStart, 0)
                Else
                    x = Len(strTmp)
                End If
            End If

            If x <= 0 Then
                Exit Do
            End If

            If blnLeviKraj = False Then
                y = SadrziNekiOdNizova(strTmp, strLevi, x)
            ElseIf blnLeviKraj = True Then
                y = SadrziNekiOdNizovaRev(strTmp, strLevi, x)
            End If

            If blnLeviInvert = False Then
                ' Outside mode 2 the part starts just after the left marker that was found; a
                ' marker not found leaves y at 0.
                y = y + DuzinaNadjenogNiza(strTmp, strLevi, y)
            End If

            If y > lngDuz Then
                y = lngDuz
            End If

            ' A forward search for the right marker begins one character after the anchor.
            If blnDesniPocetak = False Then
                z = SadrziNekiOdNizova(strTmp, strDesni, x + 1)
            ElseIf blnDesniPocetak = True Then
                z = SadrziNekiOdNizovaRev(strTmp, strDesni, x)
            End If
            ' The length of the right marker actually found is kept both for including the marker
            ' in the part and for cutting past it later.
            lngDesni = DuzinaNadjenogNiza(strTmp, strDesni, z)

            If blnDesniInvert = True Then
                z = z + lngDesni
            End If

            ' Moves z from the first character of the right marker to the last character of the
            ' part; with mode 2 the marker's length was already added, so the marker is kept.
            z = z - 1

            If z > lngDuz Then
                z = lngDuz
            End If

            ' Select Case True takes the first true case. The empty cases send invalid results,
            ' such as no left marker, no right marker or a part shorter than two characters (z <=
            ' y), to the discard code below; only a valid part jumps to lblNastavi.
            Select Case True
                Case z <= y, y <= 0
                Case z <= 0
                Case Else
                    GoTo lblNastavi
            End Select

            ' A rejected pass still shrinks the text so the loop ends: backward mode keeps only
            ' the text before the anchor, and forward mode cuts through the anchor character.
            If blnLeviPocetak = True Then
                strTmp = Left(strTmp, x - 1)
            Else
                strTmp = stringChopLeft(strTmp, x)
            End If

            GoTo lblCont

lblNastavi:
            ' Takes the characters from y through z inclusive.
            strDeo = Mid(strTmp, y, z - y + 1)

            If strOut <> "" Then
                strOut = strOut & "|$"
            End If

            strOut = strOut & strDeo

            ' Chooses where the next pass starts. Forward searches cut past the right marker (or
            ' past the anchor when the right marker was searched backward). Backward searches keep
            ' only the text before the left marker or the anchor.
            If blnLeviPocetak = False Then
                If blnDesniPocetak = False Then
                    strTmp = stringChopLeft(strTmp, z + lngDesni - 1)
                Else
                    strTmp = stringChopLeft(strTmp, x + DuzinaNadjenogNiza(strTmp, strStart, x) - 1)
                End If
            ElseIf blnLeviPocetak = True Then
                If blnLeviKraj = True Then
                    strTmp = Left(strTmp, y - 1)
                Else
                    strTmp = Left(strTmp, x - 1)
                End If
            End If

lblCont:
        Loop

        StringIzmedju = strOut
    End Function
    ''' <summary>
    ''' Returns the length of the first alternative, in list order, that matches at lngPozicija; it
    ''' does not pick the longest. For example, "&lt;|&lt;&lt;" at "&lt;&lt;" gives 1. A position
    ''' below 1 returns 0, which is why a "not found" 0 from the searches adds nothing.
    ''' </summary>
    Private Function DuzinaNadjenogNiza(ByRef strText As String, ByRef strNizovi As String, ByVal lngPozicija As Integer) As Integer
        'Vraca duzinu prvog podstringa iz niza strNizovi koji pocinje na poziciji lngPozicija u tekstu strText
        'Ako nema podstringa, vraca 0
        Dim strTmp() As String
        Dim i As Integer

        If lngPozicija < 1 Then Exit Function
        strTmp = Split(strNizovi, "|")
        For i = 0 To UBound(strTmp)
            ' Under Option Compare Text, this = ignores case, just as the searches that found the
            ' position do.
            If Mid(strText, lngPozicija, Len(strTmp(i))) = strTmp(i) Then
                DuzinaNadjenogNiza = Len(strTmp(i))
                Exit Function
            End If
        Next i
    End Function
    ''' <summary>
    ''' Returns segments intOd through intDo (1-based, inclusive) joined by the separator; e.g.
    ''' "a;b;c;d" with 2 and 3 gives "b;c".
    ''' </summary>
    Public Function SegmentiOdDo(ByRef strText As String, ByRef strSeparator As String, ByRef intOd As Short, ByRef intDo As Short) As String
        'Izdvaja segmente od, do indeksa vrednosti ukljucujuci obe vrednosti
        Dim varSegmenti() As String
        Dim i As Short
        Dim intUp As Short
        Dim intDown As Short
        Dim intMax As Short
        Dim strTmp As String

        strTmp = ""
        If strText = "" Then
            SegmentiOdDo = ""
            Exit Function
        End If
        varSegmenti = Split(strText, strSeparator)
        intMax = UBound(varSegmenti)
        ' The range is clamped to the existing segments. If the bounds still cross, no segment is
        ' added and the result is "".
        intDown = intOd - 1
        If intDown < 0 Then intDown = 0
        intUp = intDo - 1
        If intUp > intMax Then intUp = intMax
        For i = intDown To intUp
            strTmp = strTmp & varSegmenti(i) & strSeparator
        Next i
        ' Removes the separator added after the last segment.
        strTmp = stringChopRight(strTmp, Len(strSeparator))
        SegmentiOdDo = strTmp
    End Function
    ''' <summary>
    ''' Cuts t1 into consecutive chunks of intSegment characters, dropping a shorter trailing chunk.
    ''' It returns True once intPonavljanje of those chunks have been found somewhere in t2. For
    ''' example, "abcdefg" with 3 checks "abc" and "def", not "g".
    ''' </summary>
    Public Function TekstoviSadrzeIsteSegmente(ByRef t1 As String, ByRef t2 As String, ByRef intSegment As Short, Optional ByRef intPonavljanje As Short = 1) As Boolean
        'Odredjuje prvi string i prolazi kroz njega segmente odredjene duzine
        'Proverava da li se taj segment nalazi u drugom stringu
        Dim s As String
        Dim i As Integer
        Dim intDuz As Integer
        Dim n As Short
        intDuz = Len(t1)
        ' The upper bound intDuz - intSegment + 1 makes the last chunk begin where a full-length
        ' chunk still fits.
        For i = 1 To intDuz - intSegment + 1 Step intSegment
            s = Mid(t1, i, intSegment)
            If InStr(t2, s) > 0 Then n = n + 1
            If n >= intPonavljanje Then
                TekstoviSadrzeIsteSegmente = True
                Exit Function
            End If
        Next i
        TekstoviSadrzeIsteSegmente = False
    End Function

    ''' <summary>
    ''' Swaps the item with the one above it and returns its new index. At or below the lower bound
    ''' (0, or 1 when blnNulta is False), nothing moves and the index is returned as given. For
    ''' example, index 3 swaps items 2 and 3 and returns 2.
    ''' </summary>
    Public Function MatricaStavkaGore(ByRef arstrMatrica() As String, ByRef lngIndeks As Integer, Optional ByRef blnNulta As Boolean = True) As Integer
        'Pomera stavku niz nisku, pomera se za jednu poziciju, ne pomera se ako je vec na vrhu
        'Vraca novi pozicioni indeks
        Dim bytNajmanji As Short
        Dim strTmp As String
        Dim lngNajveci As Integer

        bytNajmanji = IIf(blnNulta, 0, 1)
        lngNajveci = UBound(arstrMatrica)

        Select Case lngIndeks
            Case Is < bytNajmanji
                MatricaStavkaGore = lngIndeks
                Exit Function
            Case bytNajmanji
                MatricaStavkaGore = bytNajmanji
                Exit Function
            Case Else
                strTmp = arstrMatrica(lngIndeks - 1)
                arstrMatrica(lngIndeks - 1) = arstrMatrica(lngIndeks)
                arstrMatrica(lngIndeks) = strTmp
                MatricaStavkaGore = lngIndeks - 1
        End Select
    End Function

    ''' <summary>
    ''' Swaps the item with the one below it and returns the new index. An item already at the upper
    ''' bound stays put.
    ''' </summary>
    Public Function MatricaStavkaDole(ByRef arstrMatrica() As String, ByRef lngIndeks As Integer) As Integer
        Dim lngNajveci As Integer
        Dim strTmp As String

        lngNajveci = UBound(arstrMatrica)

        Select Case lngIndeks
            Case lngNajveci
                MatricaStavkaDole = lngNajveci
                Exit Function
            Case Else
                strTmp = arstrMatrica(lngIndeks + 1)
                arstrMatrica(lngIndeks + 1) = arstrMatrica(lngIndeks)
                arstrMatrica(lngIndeks) = strTmp
                MatricaStavkaDole = lngIndeks + 1
        End Select
    End Function

    ''' <summary>
    ''' Moves the item to the lower bound by shifting every item above it down by one, so the others
    ''' keep their order; e.g. ("a","b","c","d") with index 2 becomes ("c","a","b","d") and returns
    ''' 0.
    ''' </summary>
    Public Function MatricaStavkaNaPocetak(ByRef arstrMatrica() As String, ByRef lngIndeks As Integer, Optional ByRef blnNulta As Boolean = True) As Integer
        'Pomera stavku na prvu poziciju, ne pomera se ako je vec na vrhu
        'Vraca novi pozicioni indeks
        Dim bytNajmanji As Short
        Dim strTmp As String
        Dim i As Integer
        Dim lngNajveci As Integer

        lngNajveci = UBound(arstrMatrica)
        bytNajmanji = IIf(blnNulta, 0, 1)

        Select Case lngIndeks
            Case Is < bytNajmanji
                MatricaStavkaNaPocetak = lngIndeks
                Exit Function
            Case bytNajmanji
                MatricaStavkaNaPocetak = bytNajmanji
                Exit Function
            Case Else
                strTmp = arstrMatrica(lngIndeks)
                ' Walks downward so that each item is copied before its slot is overwritten.
                For i = lngIndeks To bytNajmanji + 1 Step -1
                    arstrMatrica(i) = arstrMatrica(i - 1)
                Next i
                arstrMatrica(bytNajmanji) = strTmp
                MatricaStavkaNaPocetak = bytNajmanji
        End Select
    End Function

    ''' <summary>
    ''' Moves the item to the upper bound by shifting the items after it up one place. It always
    ''' returns the upper bound, whether or not anything moved.
    ''' </summary>
    Public Function MatricaStavkaNaKraj(ByRef arstrMatrica() As String, ByRef lngIndeks As Integer) As Integer
        'Pomera stavku na kraj, ne pomera se ako je vec tamo
        'Vraca novi poziciju indeks
        Dim strTmp As String
        Dim i As Integer
        Dim lngNajveci As Integer

        lngNajveci = UBound(arstrMatrica)

        Select Case lngIndeks
            Case lngNajveci
            Case Else
                strTmp = arstrMatrica(lngIndeks)
                For i = lngIndeks To lngNajveci - 1
                    arstrMatrica(i) = arstrMatrica(i + 1)
                Next i
                arstrMatrica(lngNajveci) = strTmp
        End Select

        MatricaStavkaNaKraj = lngNajveci
    End Function

    ''' <summary>
    ''' Grows the array by one and inserts strStavka at lngIndeks, shifting later items toward the
    ''' end, then returns the index of the new item.
    ''' </summary>
    Public Function MatricaStavkaDodaj(ByRef arstrMatrica() As String, ByRef strStavka As String, ByRef lngIndeks As Integer) As Integer
        'Umece stavku u matricu na poziciju datog indeksa
        Dim lngVelicina As Integer
        Dim i As Integer

        lngVelicina = UBound(arstrMatrica)
        lngVelicina = lngVelicina + 1
        ReDim Preserve arstrMatrica(lngVelicina)


        Select Case lngIndeks
            ' An index equal to the old last index appends after that item instead of inserting
            ' before it. For example, ("a","b","c") with 2 gives ("a","b","c",new) and returns 3,
            ' while 1 gives ("a",new,"b","c") and returns 1.
            Case lngVelicina - 1
                arstrMatrica(lngVelicina) = strStavka
                MatricaStavkaDodaj = lngVelicina
            Case Else
                For i = lngVelicina - 1 To lngIndeks Step -1
                    arstrMatrica(i + 1) = arstrMatrica(i)
                Next i
                arstrMatrica(lngIndeks) = strStavka
                MatricaStavkaDodaj = lngIndeks
        End Select

    End Function

    ''' <summary>
    ''' Removes the item at lngIndeks by shifting later items back one place and shrinking the
    ''' array. It returns the index to select next, or -1 when the array had a single slot.
    ''' </summary>
    Public Function MatricaStavkaIzbrisi(ByRef arstrMatrica() As String, ByRef lngIndeks As Integer) As Integer
        'Uklanja stavku iz matrice na poziciji datog indeksa i umanjuje matricu za 1
        Dim lngVelicina As Integer
        Dim i As Integer

        lngVelicina = UBound(arstrMatrica)

        Select Case lngVelicina
            ' A single-slot array is reset to one empty slot instead of being shrunk to nothing.
            Case 0
                'Sprecava gresku ako se sa jednom stavkom radi brisanje
                ReDim arstrMatrica(0)
                MatricaStavkaIzbrisi = -1
                Exit Function
            Case Else
                For i = lngIndeks + 1 To lngVelicina
                    arstrMatrica(i - 1) = arstrMatrica(i)
                Next i
                ' After removing the last item, the previous index is returned; otherwise the same
                ' index now holds the next item. For example, ("a","b","c") with 2 gives ("a","b")
                ' and returns 1.
                Select Case lngIndeks
                    Case lngVelicina
                        MatricaStavkaIzbrisi = lngVelicina - 1
                    Case Else
                        MatricaStavkaIzbrisi = lngIndeks
                End Select
                lngVelicina = lngVelicina - 1
                ReDim Preserve arstrMatrica(lngVelicina)
        End Select
    End Function

    ''' <summary>
    ''' Compacts the non-empty items to the front in their original order, then truncates the array
    ''' after the last of them.
    ''' </summary>
    Public Sub MatricaIzbrisiPrazneStavke(ByRef arstrMatrica() As String)
        Dim lngVelicina As Integer
        Dim lngTmp As Integer
        Dim i As Integer
        Dim strTmp As String

        lngVelicina = UBound(arstrMatrica)
        lngTmp = -1
        For i = 0 To lngVelicina
            strTmp = arstrMatrica(i)
            ' A Nothing element compares equal to "", so it is removed as well.
            If strTmp <> "" Then
                lngTmp = lngTmp + 1
                arstrMatrica(lngTmp) = strTmp
            End If
        Next i

        ' When every item is empty, the array keeps its original size and contents.
        If lngTmp >= 0 Then
            ReDim Preserve arstrMatrica(lngTmp)
        End If

    End Sub
End Module
