' INI file access. Writing and single-value reading go through the Windows profile-string API,
' while IniProcitajSekciju parses a section from the raw text. IniCopySection combines the two by
' writing every key=value line of one section into another file and section.
Option Strict Off
Option Explicit On
Module basIniFiles
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer


    Public Sub IniUpisiString(ByRef strFajl As String, ByRef strSekcija As String, ByRef strKljuc As String, ByRef strString As String)
        Call WritePrivateProfileString(strSekcija, strKljuc, strString, strFajl)
    End Sub

    Public Function IniProcitajString(ByRef strFajl As String, ByRef strSekcija As String, ByRef strKljuc As String) As String

        Dim z As String
        Dim ret As Long

        z = ""

        ' The API fills a 1024-character buffer, and ret, the count of characters copied, trims
        ' it. A missing key yields the empty default z, so an empty string comes back.
        IniProcitajString = Space(1024)

        ret = GetPrivateProfileString(strSekcija, strKljuc, z, IniProcitajString, Len(IniProcitajString), strFajl)

        IniProcitajString = Left(IniProcitajString, ret)

    End Function

    Public Function IniProcitajSekciju(ByRef strFajl As String, ByRef strSekcija As String) As String

        Dim intPoz, intBrojac As Integer
        Dim stra() As String
        Dim strLin, strTxt, strSection As String

        strSection = ""

        strTxt = TekstIzFajla(strFajl)

        strLin = "[" & LCase(strSekcija) & "]"

        ' The header match is case-insensitive, and its first occurrence at the start of a line is
        ' taken as the section start.
        intPoz = InStr(vbCrLf & LCase(strTxt), vbCrLf & strLin)

        If intPoz <= 0 Then
            IniProcitajSekciju = ""
            'vrati prazan string ako ne nadje sekciju
            Exit Function
        End If

        ' intPoz is the header's position in the original text, because the search added the same
        ' two-character prefix to both strings. Cutting there makes stra(0) the header line, so
        ' the loop starts at 1. For "[a]" CRLF "x=1", intPoz is 1 and stra(1) is "x=1".
        strTxt = Right(strTxt, Len(strTxt) - intPoz + 1)
        stra = Split(strTxt, Chr(13) + Chr(10))

        For intBrojac = 1 To UBound(stra)
            strLin = stra(intBrojac)
            'obradi liniju iz ovog segmenta
            If Left(strLin, 1) = "[" Then Exit For 'ako prepozna drugu sekciju, obustavi dalje citanje
            If Left(strLin, 1) <> ";" Then
                'obradi liniju koja nije komentar
                intPoz = InStr(strLin, "=")
                If intPoz > 1 Then
                    strSection = strSection & strLin & vbNewLine
                    'doda liniju ako postoji znak jednakosti
                End If
            End If
        Next intBrojac
        IniProcitajSekciju = strSection

    End Function

    Public Sub IniCopySection(ByRef strFile1 As String, ByRef strSection1 As String, ByRef strFile2 As String, ByRef strSection2 As String)

        Dim section As String
        Dim intPoz, intBrojac As Integer
        Dim stra() As String
        Dim strLin, strKey, strVal As String

        section = IniProcitajSekciju(strFile1, strSection1)

        stra = Split(section, Chr(13) + Chr(10))

        For intBrojac = 0 To UBound(stra)
            strLin = stra(intBrojac)
            intPoz = InStr(strLin, "=")
            ' Splits at the first "=" without trimming, so "a=b=c" gives key "a" and value "b=c".
            ' The empty element after the section's final newline is skipped.
            If intPoz > 1 Then
                'store key
                strKey = Left(strLin, intPoz - 1)
                strVal = Right(strLin, Len(strLin) - intPoz)
                Call IniUpisiString(strFile2, strSection2, strKey, strVal)
            End If
        Next

    End Sub

End Module
