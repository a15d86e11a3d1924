Imports Xunit

Public Class TextJobTests
    Private Shared Function Govornik() As Object
        ' Every call gives a new object, so text that ReciSve holds in one test never reaches
        ' another.
        Return CreateObject("PLSR01.BiserkoSolo")
    End Function

    <Fact>
    Public Sub ObradaTekstaMode0FiltersReadsNumbersAndAppliesDictionaryReplacesAndRules()
        Dim objGovornik As Object = CreateObject("PLSR01.BiseraSolo")
        Assert.Equal("djak chita chirilitsu. ", objGovornik.ObradaTeksta("Ђак чита ћирилицу.", 0S))
        ' The abbreviations "dr." and "npr." are expanded, and empty input gives "prazno ".
        Assert.Equal("daliye doktor. naposlu, na primer. hilyadu? ", objGovornik.ObradaTeksta("Da li je dr. na poslu, npr. 1000?", 0S))
        Assert.Equal("prazno ", objGovornik.ObradaTeksta("", 0S))
    End Sub

    <Fact>
    Public Sub BrojUTekstPutsOneSpaceBeforeTheScaleWordAfterHundreds()
        Dim objGovornik As Object = Govornik()
        ' Both results put exactly one space between the hundreds or group word and the scale word
        ' that follows.
        Assert.Equal("sto hilyada ", objGovornik.ObradaTeksta("100000", 0S))
        Assert.Equal("yedan milion pet hilyada ", objGovornik.ObradaTeksta("1005000", 0S))
    End Sub

    <Fact>
    Public Sub ObradaTekstaMode12NamesPositionWords()
        Assert.Equal("strana dva od pet, tri stavki nivo chetiri ", Govornik().ObradaTeksta("strana 2 of 5, 3 items level 4", 12S))
    End Sub

    <Fact>
    Public Sub ObradaTekstaModes32And34AddPauses()
        Dim strPauza As String = "." & vbCrLf & ChrW(167)
        ' In mode 32 each of "Da," and "ne." is followed by the strPauza sequence plus further
        ' line breaks, and the comma stays after the pause.
        Assert.Equal("da" & strPauza & "." & vbCrLf & vbCrLf & ChrW(167) & ", ne" & strPauza & "." & vbCrLf & " ", Govornik().ObradaTeksta("Da, ne.", 32S))
        Assert.Contains(" dobro", Govornik().ObradaTeksta("Ne... Dobro.", 34S))
    End Sub

    <Fact>
    Public Sub ObradaTekstaModes28And280PlayALetterSound()
        Dim objGovornik As Object = Govornik()
        ' A single letter in mode 28, or "razmak" in mode 280, gives empty text, yet the same
        ' letter in mode 0 reads as "sh" and two letters in mode 28 read normally.
        Assert.Equal("", objGovornik.ObradaTeksta("š", 28S))
        Assert.Equal("", objGovornik.ObradaTeksta("razmak", 280S))
        Assert.Equal("sh ", objGovornik.ObradaTeksta("š", 0S))
        Assert.Equal("ab ", objGovornik.ObradaTeksta("ab", 28S))
    End Sub

    <Fact>
    Public Sub ReciSveBuffersUntilABreak()
        Dim objGovornik As Object = Govornik()
        ' These calls share one object and their order matters: "Druga" and "pre-" are held and
        ' come back joined with "lom" by the mode 2 call, the mode 1 call returns nothing, and
        ' only the sixth "rec" returns text.
        Assert.Contains("prva retsenitsa.", objGovornik.ReciSve("Prva recenica. Druga", 0S))
        Assert.Equal("", objGovornik.ReciSve("pre-", 0S))
        Assert.Equal(" druga prelom bez kraya ", objGovornik.ReciSve("lom bez kraja", 2S))
        Assert.Equal("", objGovornik.ReciSve("odbaceno", 1S))
        For intI As Integer = 1 To 5
            Assert.Equal("", objGovornik.ReciSve("rec", 0S))
        Next
        Assert.Contains("ret", objGovornik.ReciSve("rec", 0S))
    End Sub

    <Fact>
    Public Sub FileOutputCallsReturnNothingWhileUnlicensed()
        Dim objGovornik As Object = Govornik()
        ' Each of the three calls returns empty text.
        Assert.Equal("", objGovornik.ObradaTekstaZaFajl("Dobar dan", 0S))
        Assert.Equal("", objGovornik.ReciSveZaFajl("Dobar dan.", 2S))
        Assert.Equal("", objGovornik.FiltrirajZaRecnik("куца"))
    End Sub

    <Fact>
    Public Sub EloqZastojAndProba()
        ' A space is put before each mark followed by a space, but the final "kraj." keeps its
        ' period attached; Proba trims the spaces at both ends.
        Assert.Equal("Da . Ne , a ? Jok ! kraj.", Govornik().EloqZastoj("Da. Ne, a? Jok! kraj."))
        Assert.Equal("razmak", Govornik().Proba("  razmak  "))
    End Sub

    <Fact>
    Public Sub ProcitajRecnikUsesTheChangedDictionary()
        ' The object exists before the dictionary changes, so only the ProcitajRecnik call can
        ' make it see "direktor"; Finally deletes the changed file and writes the old text back.
        Dim objGovornik As Object = Govornik()
        Dim strRecnik As String = PLSR01.App_Path() & "\language settings\languages\BiseraSolo\dictionary.dat"
        Dim strStari As String = PLSR01.ProcitajBinarno(strRecnik, True)
        PLSR01.UpisiBinarno(strRecnik, Replace(strStari, "dr1=doktor", "dr1=direktor"), True)
        Try
            objGovornik.ProcitajRecnik()
            Assert.Equal("direktor ", objGovornik.ObradaTeksta("dr", 0S))
        Finally
            IO.File.Delete(strRecnik)
            PLSR01.UpisiBinarno(strRecnik, strStari, True)
        End Try
    End Sub
End Class
