' Stand-in for winmm's sndPlaySound: this machine has no sound device, so it names the sound file on
' standard error instead of playing it.
Public Module Winmm
    ''' <summary>
    ''' Returns 1 when lpszSoundName exists, else 0.
    ''' </summary>
    Public Function sndPlaySound(ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
        Console.Error.WriteLine("sndPlaySound " & lpszSoundName)
        Return If(IO.File.Exists(lpszSoundName), 1, 0)
    End Function
End Module
