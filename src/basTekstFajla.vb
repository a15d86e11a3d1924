#Region " Imports "

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.IO
Imports System.IO.File
Imports System.Security.Permissions

#End Region

Module basTekstFajla
    'strText u strFajl uz naznaku Inkoding.
    Public Sub TekstUFajl(ByVal strFajl As String, ByVal strText As String, _
                                    ByVal intInkoding As Integer)
        Select Case intInkoding
            Case Is > 3 ' Drugi stranicni kod
                My.Computer.FileSystem.WriteAllText(strFajl, strText, False, Text.Encoding.GetEncoding(intInkoding))
            Case 3 ' UTF8 -> Default (srFormat bez parametara)
                My.Computer.FileSystem.WriteAllText(strFajl, strText, False, Text.Encoding.UTF8)
            Case 2 ' Unicode
                My.Computer.FileSystem.WriteAllText(strFajl, strText, False, Text.Encoding.Unicode)
            Case 1 ' Ascii ili Default (znatno brze od UTF8)
                My.Computer.FileSystem.WriteAllText(strFajl, strText, False, Text.Encoding.ASCII)
        End Select
    End Sub
    Public Function TekstIzFajla(ByVal strFajl As String) As String
        ' Procita string iz stringa sa naznakom Inkodinga u strFajl.
        Dim strText As String = ""
        If Not My.Computer.FileSystem.FileExists(strFajl) Then Return ""
        ' Da li se fajl moze otvoriti ?
        Select Case InkodingFajla(strFajl)
            Case 1
                strText = My.Computer.FileSystem.ReadAllText(strFajl, Text.Encoding.ASCII)
            Case 2
                strText = My.Computer.FileSystem.ReadAllText(strFajl, Text.Encoding.Unicode)
            Case 3
                strText = My.Computer.FileSystem.ReadAllText(strFajl, Text.Encoding.UTF8)
        End Select
        Return strText
    End Function
    Public Function InkodingFajla(ByVal strFajl As String) As Integer
        ' => 0/1/2/3
        If Not My.Computer.FileSystem.FileExists(strFajl) Then Return 0
        Dim blnDaLiImaBOM As Boolean = True ' => Po default je BOM obavezno!
        ' Da li se fajl moze otvoriti ?
        Dim fs As FileStream = New FileStream(strFajl, FileMode.Open, _
            FileAccess.Read, FileShare.Read)
        If fs.CanSeek Then
            Dim rga_bajtovi(3) As Byte
            ' Procitace prva 4 byte-a iz fajla!?
            fs.Read(rga_bajtovi, 0, 4)
            If rga_bajtovi(0) = &HEF And rga_bajtovi(1) = &HBB And rga_bajtovi(2) = &HBF Then
                InkodingFajla = 3 ' UTF8
            Else
                If rga_bajtovi(0) = &HFF And rga_bajtovi(1) = &HFE Or _
                rga_bajtovi(0) = &HFE And rga_bajtovi(1) = &HFF Then
                    InkodingFajla = 2 ' Unicode
                Else
                    ' sledeca linija bi trebala testirati da li je Ascii, no to je - tesko!?
                    InkodingFajla = 1 ' Ascii
                End If
            End If
        End If
        fs.Close()
    End Function
    Sub Test()
        Dim strFajl As String
        Dim intInkoding As Integer
        strFajl = App_Path() & "\test.txt"
        intInkoding = InkodingFajla(strFajl) ' 1
        MsgBox(intInkoding)
    End Sub
    Public Sub TekstDopisiUFajl(ByVal strFajl As String, ByVal strText As String, _
                                    ByVal intInkoding As Integer)
        Select Case intInkoding
            Case Is > 3 ' Drugi stranicni kod
                My.Computer.FileSystem.WriteAllText(strFajl, strText, True, Text.Encoding.GetEncoding(intInkoding))
            Case 3 ' UTF8 -> Default (srFormat bez parametara)
                My.Computer.FileSystem.WriteAllText(strFajl, strText, True, Text.Encoding.UTF8)
            Case 2 ' Unicode
                My.Computer.FileSystem.WriteAllText(strFajl, strText, True, Text.Encoding.Unicode)
            Case 1 ' Ascii ili Default (znatno brze od UTF8)
                My.Computer.FileSystem.WriteAllText(strFajl, strText, True, Text.Encoding.ASCII)
        End Select
    End Sub

    Public Sub TekstLog(ByVal strText As String, Optional ByVal intInkoding As Integer = 1)
        ' Izvestaj o vremenu izvrsavanja parcijalnih blokova enkriptovanog koda.
        ' Postoji mogucnost promene Inkodinga po akciji !
        ' Fajl se uvek otvara u novoj porukom - sam za sebe:
        Dim strFajl As String = App_Path() & "\log.txt"
        Dim strVreme As String = TimeString
        strText = strText + " " + strVreme + vbCrLf
        TekstDopisiUFajl(strFajl, strText, intInkoding)
    End Sub
End Module
