Imports Xunit

Public Class RuleTests
    Private Shared Function Obrada(ByVal strTekst As String) As String
        Dim objGovornik As Object = CreateObject("PLSR01.BiseraSolo")
        Return objGovornik.ObradaTeksta(strTekst, 0S)
    End Function

    <Fact>
    Public Sub BrojUTekstReadsGroupsAndScaleForms()
        ' Each number is followed by one space; 21000 gives "yedna hilyada", while 1000 alone
        ' gives "hilyadu".
        Assert.Equal("trinaest chetrdeset chetrdeset pet trista dve hilyade dvadeset yedna hilyada petnaest hilyada tri miliona ", Obrada("13 40 45 300 2000 21000 15000 3000000"))
        Assert.Equal("hilyadu ", Obrada("1000"))
    End Sub

    <Fact>
    Public Sub BrojUTekstReadsDigitByDigitWithALeadingZeroOrOverTwelveDigits()
        ' "0123" starts with a zero and "1234567890123" has 13 digits, and both are read one digit
        ' at a time.
        Assert.Equal("nula yedan dva tri yedan dva tri chetiri pet shest sedam osam devet nula yedan dva tri ", Obrada("0123 1234567890123"))
    End Sub

    <Fact>
    Public Sub BrojUTekstReadsDigitByDigitWhenCifreIsSet()
        Dim strFajl As String = PLSR01.App_Path() & "\language settings\languages\BiseraSolo\settings.ini"
        Dim strStari As String = IO.File.ReadAllText(strFajl)
        ' Obrada creates its object after this write, so the changed setting is already in the
        ' file when that object is made; Finally puts the old text back even when the assertion
        ' fails, and the test changes nothing if the file lacks "cifre=0".
        IO.File.WriteAllText(strFajl, Replace(strStari, "cifre=0", "cifre=1"), Text.Encoding.UTF8)
        Try
            Assert.Equal("dva tri ", Obrada("23"))
        Finally
            IO.File.WriteAllText(strFajl, strStari, Text.Encoding.UTF8)
        End Try
    End Sub

    <Fact>
    Public Sub PripremiTekstSplitsCaseChangesLettersFromDigitsAndKeepsPunctuation()
        ' "noviSad" splits at the case change, "abc12" at the digits, and the hyphen and
        ' parentheses stay as separate tokens.
        Assert.Equal("novi sad abts dvanaest a - b (x) ", Obrada("noviSad abc12 a-b (x)"))
    End Sub

    <Fact>
    Public Sub RecnikSegmentRuleAndSpellingOfWordsWithoutVowels()
        Assert.Equal("yedanest vrh b z k ", Obrada("jedanaest vrh bzk"))
    End Sub

    <Fact>
    Public Sub PravilaLookAtTheNeighbour()
        Assert.Equal("yaya moi ", Obrada("jaja moj"))
    End Sub

    <Fact>
    Public Sub PresekTakesTheFirstMarkInItsOrder()
        Dim objGovornik As Object = CreateObject("PLSR01.BiserkoSolo")
        ' Both calls go to one object: the second passes empty text with mode 2 and still gets "
        ' ne.", the part of the first call's text it did not return.
        Assert.StartsWith(" da.", objGovornik.ReciSve("Da? Ne.", 0S))
        Assert.StartsWith(" ne.", objGovornik.ReciSve("", 2S))
    End Sub

    <Fact>
    Public Sub StringHelpers()
        ' A count longer than the string gives "" rather than an error; segment -1 gives the last
        ' segment and 4 (past the end) gives "".
        Assert.Equal("cdef", PLSR01.stringChopLeft("abcdef", 2))
        Assert.Equal("", PLSR01.stringChopLeft("ab", 5))
        Assert.Equal("abcd", PLSR01.stringChopRight("abcdef", 2))
        Assert.Equal("c", PLSR01.StringSegment("a,b,c", ",", -1S))
        Assert.Equal("", PLSR01.StringSegment("a,b,c", ",", 4S))
        Assert.Equal("12", PLSR01.StringIzmedju("x=12;", "", 1S, "=|:", 1S, ";", 1S))
        Assert.Equal("", PLSR01.StringIzmedju("abcdef;", "", 1S, "=", 1S, ";", 1S))
        Assert.Equal("12>", PLSR01.StringIzmedju("<12>;", "", 1S, "<", 1S, ">|;", 2S))
        Assert.Equal("12|$34", PLSR01.StringIzmedju("<12><34>", "", 1S, "<", 1S, ">|;;;;", 1S))
    End Sub
End Class
