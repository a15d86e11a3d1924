' Does a screen reader script's part: Example <Class> creates PLSR01.<Class> once with CreateObject,
' then makes each call read from standard input (the method name and its arguments separated by
' "|") late-bound on that object and prints what it returns. FisPage|<text file>|<caret>|<page>
' puts the file into a text box and hands FisPage its handle.
Module Example
    Sub Main(ByVal args() As String)
        Dim objGovornik As Object = CreateObject("PLSR01." & args(0))
        Dim strLinija As String = Console.ReadLine()
        Do While strLinija IsNot Nothing
            Dim arstrDelovi() As String = Split(strLinija, "|")
            If arstrDelovi(0) = "FisPage" Then
                ' The edit control is the caller's: a text box holding the file, caret placed.
                Dim txtPolje As New System.Windows.Forms.TextBox With {.Multiline = True, .WordWrap = False, .Text = IO.File.ReadAllText(arstrDelovi(1))}
                txtPolje.SelectionStart = CInt(arstrDelovi(2))
                Dim intHwnd As Integer = txtPolje.Handle.ToInt32()
                Dim intStrana As Integer = CInt(arstrDelovi(3))
                Dim objRezultat As Object = objGovornik.FisPage(intHwnd, intStrana)
                Console.WriteLine(objRezultat & " page " & intStrana & " caret " & txtPolje.SelectionStart)
            Else
                Dim arobjArgumenti(UBound(arstrDelovi) - 1) As Object
                Array.Copy(arstrDelovi, 1, arobjArgumenti, 0, arobjArgumenti.Length)
                Console.WriteLine(CallByName(objGovornik, arstrDelovi(0), CallType.Method, arobjArgumenti))
            End If
            strLinija = Console.ReadLine()
        Loop
    End Sub
End Module
