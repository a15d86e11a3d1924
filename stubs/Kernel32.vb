' Stand-in for kernel32's GetPrivateProfileString, which Mono lacks: it reads the INI file itself.
Public Module Kernel32
    ''' <summary>
    ''' Puts the trimmed value of lpKeyName in section lpApplicationName (both matched without
    ''' regard to case), or lpDefault when there is none, into lpReturnedString, cut to nSize - 1
    ''' characters, and returns its length.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim strVrednost As String = lpDefault
        Dim blnUSekciji As Boolean = False
        Dim strLinija As String
        Dim intPoz As Integer

        If IO.File.Exists(lpFileName) Then
            For Each strLinija In IO.File.ReadAllLines(lpFileName)
                strLinija = Trim(strLinija)
                If Left(strLinija, 1) = "[" Then
                    blnUSekciji = String.Equals(strLinija, "[" & lpApplicationName & "]", StringComparison.OrdinalIgnoreCase)
                ElseIf blnUSekciji Then
                    intPoz = InStr(strLinija, "=")
                    If intPoz > 1 AndAlso String.Equals(Trim(Left(strLinija, intPoz - 1)), lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                        strVrednost = Trim(Mid(strLinija, intPoz + 1))
                        Exit For
                    End If
                End If
            Next
        End If
        If Len(strVrednost) > nSize - 1 Then strVrednost = Left(strVrednost, nSize - 1)
        lpReturnedString = strVrednost
        Return Len(strVrednost)
    End Function
End Module
