' Stand-in for user32's GetKeyState and SendMessageA, which Mono lacks: both are handed on to
' Windows Forms (run under an X display, such as xvfb-run).
Public Module User32
    Private Const EM_GETSEL As Integer = &HB0
    Private Const EM_SETSEL As Integer = &HB1
    Private Const EM_SCROLLCARET As Integer = &HB7
    Private Const EM_GETLINECOUNT As Integer = &HBA
    Private Const EM_LINEINDEX As Integer = &HBB
    Private Const EM_LINELENGTH As Integer = &HC1
    Private Const EM_LINEFROMCHAR As Integer = &HC9

    ''' <summary>
    ''' The low bit is set while the lock key (Caps Lock 20, Num Lock 144, Scroll Lock 145) is on.
    ''' </summary>
    Public Function GetKeyState(ByVal nVirtKey As Integer) As Short
        Return If(System.Windows.Forms.Control.IsKeyLocked(CType(nVirtKey, System.Windows.Forms.Keys)), 1S, 0S)
    End Function

    ''' <summary>
    ''' EM_GETSEL: writes the selection start and end into wParam and lParam.
    ''' </summary>
    Public Function SendMessage1(ByVal hwnd As Integer, ByVal wMsg As Integer, ByRef wParam As Integer, ByRef lParam As Integer) As Integer
        Dim txtPolje As System.Windows.Forms.TextBoxBase = Polje(hwnd)
        wParam = txtPolje.SelectionStart
        lParam = txtPolje.SelectionStart + txtPolje.SelectionLength
        Return (lParam << 16) Or (wParam And &HFFFF)
    End Function

    ''' <summary>
    ''' The edit messages FisPage sends, with the meaning Windows gives them; lines end at LF.
    ''' </summary>
    Public Function SendMessage0(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim txtPolje As System.Windows.Forms.TextBoxBase = Polje(hwnd)
        Dim strTekst As String = txtPolje.Text
        Select Case wMsg
            Case EM_SETSEL
                txtPolje.Select(wParam, lParam - wParam)
            Case EM_SCROLLCARET
                txtPolje.ScrollToCaret()
            Case EM_GETLINECOUNT
                Return Split(strTekst, vbLf).Length
            Case EM_LINEFROMCHAR
                Return Split(Left(strTekst, wParam), vbLf).Length - 1
            Case EM_LINEINDEX
                Dim intPoz As Integer = 0
                For intLinija As Integer = 1 To wParam
                    intPoz = InStr(intPoz + 1, strTekst, vbLf)
                    If intPoz = 0 Then Return -1
                Next
                Return intPoz
            Case EM_LINELENGTH
                Dim intPocetak As Integer = InStrRev(Left(strTekst, wParam), vbLf)
                Dim intKraj As Integer = InStr(intPocetak + 1, strTekst, vbLf)
                If intKraj = 0 Then intKraj = Len(strTekst) + 1
                Return Len(Replace(Mid(strTekst, intPocetak + 1, intKraj - intPocetak - 1), vbCr, ""))
        End Select
        Return 0
    End Function

    Private Function Polje(ByVal hwnd As Integer) As System.Windows.Forms.TextBoxBase
        Return CType(System.Windows.Forms.Control.FromHandle(New IntPtr(hwnd)), System.Windows.Forms.TextBoxBase)
    End Function
End Module
