Imports Xunit

Public Class KeyboardTests
    ''' <summary>
    ''' Each call builds a new BiserkoSolo, so no state carries from one assertion to the next;
    ''' dblVerzija stays 700000 except in the one assertion that passes 800000.
    ''' </summary>
    Private Shared Function Ime(ByVal dblTaster As Double, ByVal strIme As String, ByVal strTastatura As String, Optional ByVal dblVerzija As Double = 700000) As String
        Dim objGovornik As Object = CreateObject("PLSR01.BiserkoSolo")
        Return objGovornik.ImeTastera(dblTaster, strIme, strTastatura, dblVerzija)
    End Function

    <Fact>
    Public Sub ImeTasteraNamesLettersAndSymbolsFromTheLayout()
        ' With no flag bits, code 21 gives the layout's character followed by LF; adding &H100000
        ' (1048597 in all) gives the capital followed by CR, and the next line checks that
        ' &H200000 with version 800000 gives the same.
        Assert.Equal("y" & vbLf, Ime(21, "y", "US"))
        Assert.Equal("z" & vbLf, Ime(21, "z", "Serbian Latin"))
        Assert.Equal("Z" & vbCr, Ime(&H100000 + 21, "z", "Serbian Latin"))
        Assert.Equal("Z" & vbCr, Ime(&H200000 + 21, "z", "Serbian Latin", 800000))
        Assert.Equal("!" & vbLf, Ime(&H100000 + 2, "1", "US"))
        Assert.Equal("y" & vbLf, Ime(21, "y", "German"))
    End Sub

    <Fact>
    Public Sub ImeTasteraAltControlSymbolsOnlyOffTheFirstLayout()
        ' &H800 + &H100 + 16 is 2320; the Serbian Latin layout gives a single symbol for it, while
        ' US falls back to naming the modifiers and the key.
        Assert.Equal("\", Ime(&H800 + &H100 + 16, "q", "Serbian Latin"))
        Assert.Equal("Alt Control q", Ime(&H800 + &H100 + 16, "q", "US"))
    End Sub

    <Fact>
    Public Sub ImeTasteraFixedNamesForKeypadSpaceLockAndOtherKeys()
        ' Code 71 without flags reads as "7" but with the &H100000 bit as "Shift Home", and Caps
        ' Lock with that bit gives "Shift " with nothing after the space.
        Assert.Equal("7", Ime(71, "Home", "US"))
        Assert.Equal("Shift Home", Ime(&H100000 + 71, "Home", "US"))
        Assert.Equal("Shift razmak", Ime(&H100000 + 57, "Space", "US"))
        Assert.Equal("Shift ", Ime(&H100000 + 58, "Caps Lock", "US"))
        Assert.Equal("F1", Ime(59, "F1", "US"))
    End Sub

    <Fact>
    Public Sub FisPagePagesATextBoxInBlocksOf2000()
        Dim objGovornik As Object = CreateObject("PLSR01.BiseraSolo")
        ' Reading Handle creates the window handle, which FisPage is given as an Integer.
        Dim txtPolje As New System.Windows.Forms.TextBox With {.Multiline = True, .WordWrap = False, .Text = New String("a"c, 4500)}
        Dim intHwnd As Integer = txtPolje.Handle.ToInt32()
        Dim intStrana As Integer = 0
        txtPolje.SelectionStart = 2500
        ' intStrana is passed as a variable, so the late-bound call can write a changed page back
        ' to it, as the later assertion on 3 relies on.
        Assert.Equal(2, objGovornik.FisPage(intHwnd, intStrana))
        intStrana = 2
        objGovornik.FisPage(intHwnd, intStrana)
        Assert.Equal(2000, txtPolje.SelectionStart)
        ' The text holds 4500 characters, three blocks of 2000 (2000, 2000, 500); asking for page
        ' 9 writes 3 back and moves the caret to 4000, and -1 moves it to 0.
        intStrana = 9
        objGovornik.FisPage(intHwnd, intStrana)
        Assert.Equal(3, intStrana)
        Assert.Equal(4000, txtPolje.SelectionStart)
        intStrana = -1
        objGovornik.FisPage(intHwnd, intStrana)
        Assert.Equal(0, txtPolje.SelectionStart)
    End Sub
End Class
