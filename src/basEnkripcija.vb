' Password-based file encryption with RijndaelManaged. Enkripcija and Dekripcija derive a 32-byte
' key and a 16-byte IV from one SHA-512 digest of the password and pass both to
' EncryptOrDecryptFile, which streams the input file through a CryptoStream into the output file.
' The same password always yields the same key and IV, so decryption needs only the password used
' to encrypt. ProbaEnkripcije runs a round trip on files in the radni folder.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography

Module basEnkripcija
    Dim gstrFileToEncrypt, gstrFileToDecrypt, gstrOutputEncrypt, gstrOutputDecrypt As String
    ''' <summary>
    ''' The streams are held at module level so the catch block can close them, and each call
    ''' overwrites them.
    ''' </summary>
    Private fsInput As FileStream
    Private fsOutput As FileStream

    Private Enum CryptoAction
        ActionEncrypt = 1
        ActionDecrypt = 2
    End Enum

    ''' <summary>
    ''' Each character goes through Asc and CByte, so a character whose Asc value exceeds 255 makes
    ''' CByte throw. The first 32 bytes of the 64-byte SHA-512 digest become a 256-bit key.
    ''' </summary>
    Private Function CreateKey(ByVal strPassword As String) As Byte()
        'Funkcija treba da generiše niz bajtova iz datog stringa
        '
        'Pretvaranje stringa u niz bajtova
        'Napravili smo SHA512 hesh i uzeli ga kao kljuc

        Dim chrData() As Char = strPassword.ToCharArray()
        Dim bytDataToHash() As Byte
        Dim bytResult() As Byte
        Dim _
          mySHA512 As SHA512Managed

        ReDim bytDataToHash((chrData.GetUpperBound(0)))

        'konvertuj niz
        Dim I As Integer
        For I = 0 To chrData.GetUpperBound(0)
            bytDataToHash(I) = CByte(Asc(chrData(I)))
        Next

        mySHA512 = New SHA512Managed()

        bytResult = mySHA512.ComputeHash(bytDataToHash)

        'vrati jedinstveni kljuc
        Dim bytTemp(31) As Byte
        Dim j As Integer

        For j = 0 To 31
            bytTemp(j) = bytResult(j)
        Next

        Return bytTemp

    End Function

    ''' <summary>
    ''' Hashes the password the same way as CreateKey but takes digest bytes 32 to 47, so key and IV
    ''' come from one digest without overlapping.
    ''' </summary>
    Private Function CreateIV(ByVal strPassword As String) As Byte()
        'Funkcija treba da generiše niz bajtova iz datog stringa
        'distanca od kljuca za 32 bajta

        Dim chrData() As Char = strPassword.ToCharArray()
        Dim bytDataToHash() As Byte
        Dim bytResult() As Byte
        Dim _
          mySHA512 As SHA512Managed

        ReDim bytDataToHash((chrData.GetUpperBound(0)))

        'konvertuj niz
        Dim I As Integer
        For I = 0 To chrData.GetUpperBound(0)
            bytDataToHash(I) = CByte(Asc(chrData(I)))
        Next

        mySHA512 = New SHA512Managed()

        bytResult = mySHA512.ComputeHash(bytDataToHash)

        'vrati jedinstveni kljuc
        Dim bytTemp(15) As Byte
        Dim j As Integer

        For j = 32 To 47
            bytTemp(j - 32) = bytResult(j)
        Next

        Return bytTemp

    End Function

    Private Sub EncryptOrDecryptFile(ByVal strInputFile As String, ByVal strOutputFile As String, ByVal bytKey() As Byte, ByVal bytIV() As Byte, ByVal Direction As CryptoAction)
        'This function takes both a key and an IV.  The key may be of 16 (128 bit),24 (192 bit) or 32 (256 bit) bytes,
        'but the IV must always be 16 bytes.

        Dim objICryptoTransform As ICryptoTransform
        Dim objCryptoStream As CryptoStream

        'Open file as requested
        Try

            fsInput = New FileStream(strInputFile, FileMode.Open, FileAccess.Read)

            ' OpenOrCreate followed by SetLength(0) truncates an existing output file, so no old
            ' bytes remain past the new end.
            fsOutput = New FileStream(strOutputFile, FileMode.OpenOrCreate, FileAccess.Write)
            fsOutput.SetLength(0)

            ' The array holds 4097 bytes, but each Read asks for at most 4096. The loop ends once
            ' the counted bytes reach the input length read at open.
            Dim bytBuffer(4096) As Byte
            Dim lngBytesProcessed As Long = 0
            Dim lngFileLength As Long = fsInput.Length
            Dim intBytesInCurrentBlock As Integer

            Dim objCSP As RijndaelManaged = New RijndaelManaged()
            'Create Encryptor/Decryptor
            Select Case Direction

                Case CryptoAction.ActionEncrypt
                    objICryptoTransform = objCSP.CreateEncryptor(bytKey, bytIV)
                    ' Both directions write through the CryptoStream into fsOutput.
                    ' RijndaelManaged defaults to CBC with PKCS7 padding, so 100 plain bytes
                    ' encrypt to 112 and 96 bytes also grow to 112.
                    objCryptoStream = New CryptoStream(fsOutput, objICryptoTransform, CryptoStreamMode.Write)

                Case CryptoAction.ActionDecrypt
                    objICryptoTransform = objCSP.CreateDecryptor(bytKey, bytIV)
                    objCryptoStream = New CryptoStream(fsOutput, objICryptoTransform, CryptoStreamMode.Write)

            End Select

            'Read from the input file,
            'then write to the output file.

            Do While lngBytesProcessed < lngFileLength
                intBytesInCurrentBlock = fsInput.Read(bytBuffer, 0, 4096)
                objCryptoStream.Write(bytBuffer, 0, intBytesInCurrentBlock)
                lngBytesProcessed = lngBytesProcessed + intBytesInCurrentBlock
            Loop

            ' Closing the CryptoStream writes the final padded block and closes fsOutput along
            ' with it.
            objCryptoStream.Close()
            fsInput.Close()
            fsOutput.Close()


            If Direction = CryptoAction.ActionEncrypt Then

            End If

            If Direction = CryptoAction.ActionDecrypt Then

            End If

            Dim st As String = vbCrLf
            If Direction = CryptoAction.ActionEncrypt Then

            End If

        Catch exception As Exception When Err.Number = 53

        Catch exception As Exception
            ' Any other exception closes whatever streams the module fields hold. Both catch
            ' branches swallow the error, so the caller receives no exception and no status.
            If fsInput IsNot Nothing Then fsInput.Close()
            If fsOutput IsNot Nothing Then fsOutput.Close()
            If Direction = CryptoAction.ActionDecrypt Then

            End If
        End Try
    End Sub

    Public Sub Enkripcija(ByVal strUlazniFajl As String, ByVal strIzlazniFajl As String, ByVal strPassword As String)

        Dim bytKey() As Byte = CreateKey(strPassword)
        Dim bytIV() As Byte = CreateIV(strPassword)

        EncryptOrDecryptFile(strUlazniFajl, strIzlazniFajl, bytKey, bytIV, CryptoAction.ActionEncrypt)

    End Sub

    Public Sub Dekripcija(ByVal strUlazniFajl As String, ByVal strIzlazniFajl As String, ByVal strPassword As String)
        Dim bytKey() As Byte = CreateKey(strPassword)
        Dim bytIV() As Byte = CreateIV(strPassword)

        EncryptOrDecryptFile(strUlazniFajl, strIzlazniFajl, bytKey, bytIV, CryptoAction.ActionDecrypt)
    End Sub


    ''' <summary>
    ''' test1.doc in radni is encrypted to test2.doc and then decrypted to test3.doc, with
    ''' strTmpFajl as the password and strLozinka supplying the extension, so test1 and test3 should
    ''' then match.
    ''' </summary>
    Public Sub ProbaEnkripcije()

        Dim strFileToEncrypt, strOutputEncrypt, strOutputDecrypt As String

        Dim strFajl As String = "test"
        Dim strLozinka As String = ".doc"

        Dim strTmpFajl As String

        strFileToEncrypt = App_Path() + "\radni\" + strFajl + "1" + strLozinka
        strOutputEncrypt = App_Path() + "\radni\" + strFajl + "2" + strLozinka
        strOutputDecrypt = App_Path() + "\radni\" + strFajl + "3" + strLozinka

        strTmpFajl = "proba"

        Enkripcija(strFileToEncrypt, strOutputEncrypt, strTmpFajl)
        Dekripcija(strOutputEncrypt, strOutputDecrypt, strTmpFajl)


    End Sub

End Module
