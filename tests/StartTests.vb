Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub NewLoadsTheLanguageDataOfEitherSpeaker()
        ' Here the objects are made with New rather than CreateObject; 20 from ProbaFistre is the
        ' value the tests expect once loading has succeeded.
        Dim objBisera As Object = New PLSR01.BiseraSolo()
        Assert.Equal(20S, objBisera.ProbaFistre())
        Assert.Equal("dobar dan, kutsa sto dvadeset tri. ", objBisera.ObradaTeksta("Dobar dan, kuca 123.", 0S))
        Dim objBiserko As Object = New PLSR01.BiserkoSolo()
        Assert.Equal(20S, objBiserko.ProbaFistre())
        ' BiserkoSolo takes Cyrillic input and returns it in Latin spelling.
        Assert.Equal("kutsa", Trim(objBiserko.ObradaTeksta("куца", 0S)))
    End Sub

    <Fact>
    Public Sub AMissingLanguageFileGivesItsOwnCodeAndEmptyText()
        For Each strGovornik As String In {"BiseraSolo", "BiserkoSolo"}
            ' Backslashes become slashes so that File.Move works where the separator is a slash;
            ' renaming the file hides it from a new object.
            Dim strFajl As String = PLSR01.App_Path().Replace("\", "/") & "/language settings/languages/" & strGovornik & "/numbers.ini"
            IO.File.Move(strFajl, strFajl & ".skriven")
            Try
                Dim objGovornik As Object = CreateObject("PLSR01." & strGovornik)
                ' Without numbers.ini, each speaker gives 16 and empty text from both calls;
                ' Finally restores the name even when an assertion fails, and a new object made
                ' afterwards gives 20 again.
                Assert.Equal(16S, objGovornik.ProbaFistre())
                Assert.Equal("", objGovornik.ObradaTeksta("Dobar dan", 0S))
                Assert.Equal("", objGovornik.ReciSve("Dobar dan.", 2S))
            Finally
                IO.File.Move(strFajl & ".skriven", strFajl)
            End Try
            Assert.Equal(20S, CreateObject("PLSR01." & strGovornik).ProbaFistre())
        Next
    End Sub

    <Fact>
    Public Sub IniProcitajSekcijuKeepsOnlyKeyLinesOfItsSection()
        Dim strFajl As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(strFajl, "[a]" & vbCrLf & "x=1" & vbCrLf & ";y=2" & vbCrLf & "bez jednakosti" & vbCrLf & "=3" & vbCrLf & "[B]" & vbCrLf & "z=4" & vbCrLf, Text.Encoding.UTF8)
        ' Section names match regardless of case; a line starting with ";", one without "=" and
        ' one starting with "=" are all dropped, kept lines end with CRLF, and a missing section
        ' gives "".
        Assert.Equal("x=1" & vbCrLf, PLSR01.IniProcitajSekciju(strFajl, "A"))
        Assert.Equal("z=4" & vbCrLf, PLSR01.IniProcitajSekciju(strFajl, "b"))
        Assert.Equal("", PLSR01.IniProcitajSekciju(strFajl, "c"))
        IO.File.Delete(strFajl)
    End Sub

    <Fact>
    Public Sub EnkriptujProfilWritesADatThatProcitajBinarnoReadsBack()
        Dim strIzvor As String = IO.Path.Combine(IO.Path.GetTempPath(), "plsr01izvor")
        Dim strCilj As String = IO.Path.Combine(IO.Path.GetTempPath(), "plsr01cilj")
        IO.Directory.CreateDirectory(strIzvor)
        IO.Directory.CreateDirectory(strCilj)
        ' Encoding.Unicode writes UTF-16 with a byte order mark, and ProcitajBinarno with True
        ' returns that mark as U+FEFF at the start of the text.
        IO.File.WriteAllText(strIzvor & "/proba.txt", "zaglavlje" & vbCrLf & "čćđšž", Text.Encoding.Unicode)
        PLSR01.EnkriptujProfil(strIzvor, strCilj)
        Dim strDat As String = strCilj & "/proba.dat"
        Assert.NotEqual(IO.File.ReadAllBytes(strIzvor & "/proba.txt"), IO.File.ReadAllBytes(strDat))
        Assert.Equal(ChrW(&HFEFF) & "zaglavlje" & vbCrLf & "čćđšž", PLSR01.ProcitajBinarno(strDat, True))
        IO.Directory.Delete(strIzvor, True)
        IO.Directory.Delete(strCilj, True)
    End Sub
End Class
