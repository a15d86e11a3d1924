' Does a screen reader script's part: Example <Class> creates PLSR01.<Class> once with CreateObject,
' then makes each call read from standard input (the method name and its arguments separated by
' "|") late-bound on that object and prints what it returns.
Module Example
    Sub Main(ByVal args() As String)
        Dim objGovornik As Object = CreateObject("PLSR01." & args(0))
        Dim strLinija As String = Console.ReadLine()
        Do While strLinija IsNot Nothing
            Dim arstrDelovi() As String = Split(strLinija, "|")
            Dim arobjArgumenti(UBound(arstrDelovi) - 1) As Object
            Array.Copy(arstrDelovi, 1, arobjArgumenti, 0, arobjArgumenti.Length)
            Console.WriteLine(CallByName(objGovornik, arstrDelovi(0), CallType.Method, arobjArgumenti))
            strLinija = Console.ReadLine()
        Loop
    End Sub
End Module
