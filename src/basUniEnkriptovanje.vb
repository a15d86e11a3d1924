#Region " Imports "

Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.IO.File
Imports System.Environment

#End Region


Module basUniEnkriptovanje
    Public Function ProcitajBinarno(ByRef strFajl As String, _
                       Optional ByRef blnDekriptuj As Boolean = False) As String
        ' => Dekriptovan fajl u formatu string, ako je argument TRUE

        Dim arbytBufer(0) As Byte
        ' Otvaranje fajla:
        Dim intFajl As Short = FreeFile() ' strFajl je vec sadrzao putanju !!!
        ' Baratam sa fajlovima, nema razlike da li je strFajl smesten na Win, Unix ili Mac
        FileOpen(intFajl, strFajl, OpenMode.Binary, OpenAccess.Read)
        If LOF(intFajl) > 0 Then
            ReDim arbytBufer(LOF(intFajl) - 1)
            FileGet(intFajl, arbytBufer)
        End If
        FileClose(intFajl)

        If blnDekriptuj Then
            SifrujBinarno(arbytBufer)
        End If
        ' Pretvori bajtove u UNICODE String koristeci ovu formulu!:
        Dim strTekst As String = Text.Encoding.Unicode.GetString(arbytBufer)
        Return strTekst
    End Function
    Public Sub UpisiBinarno(ByRef strFajl As String, ByRef strText As String, _
                            Optional ByRef blnEnkriptuj As Boolean = False)
        ' Cuva String strText u Binarni fajl strFajl.

        Dim arbytText() As Byte
        Dim intFajl As Short

        arbytText = Text.Encoding.Unicode.GetBytes(strText)
        If blnEnkriptuj Then SifrujBinarno(arbytText)
        ' Otvaram fajl i upisujem ga.
        intFajl = FreeFile()
        FileOpen(intFajl, strFajl, OpenMode.Binary, OpenAccess.Write)
        FilePut(intFajl, arbytText)
        FileClose(intFajl)
    End Sub
    Public Sub SifrujBinarno(ByRef arbytText() As Byte) ' => Byte[]
        ' On the Fly Enkriptovanje niza bajtova arbytText

        Dim intl1 As Short
        Dim bytTajniProfil1 As Short = &H6D ' m
        Dim bytTajniProfil2 As Short = &H65 ' e
        ' m_ je interni parcijalni niz.

        Dim intUbound_m_arbytText, intm_ArbytUbound, intI As Integer

        ' Kodiranje, dekodiranje - " Exclusive Or "
        intUbound_m_arbytText = UBound(arbytText) ' 0 => 1
        intl1 = intUbound_m_arbytText Mod 2 '=1/0
        intm_ArbytUbound = intUbound_m_arbytText - intl1 ' 0

        For intI = 0 To intm_ArbytUbound - 1 Step 2
            ' Zamena parova karaktera:
            ' SADA SVAKI PARNI byte xor tajni bajt
            ' SADA SVAKI NEPARNI byte xor tajni bajt
            arbytText(intI) = arbytText(intI) Xor bytTajniProfil1
            arbytText(intI + 1) = arbytText(intI + 1) Xor bytTajniProfil2
        Next intI
        If intl1 > 0 Then
            ' Ima slucajeva kada je ostalo 1 slovo!
            arbytText(intUbound_m_arbytText - 1) = arbytText(intUbound_m_arbytText - 1) Xor bytTajniProfil1
        End If
    End Sub
End Module
