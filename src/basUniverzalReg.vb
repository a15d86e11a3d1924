''' <summary>
''' Works out licence codes from hardware identifiers and checks them against .lic files, keeping
''' all state in module fields. Callers first set company, program, component and user with the
''' Postavi setters and call OsnovniPodaci, which fills the removable-drive letter list, the USB
''' mass-storage serial list and the processor ID list. Ideja1 (or Ideja1R) then picks an identifier
''' and sets the mode (UNI, USB or HDD) and the location. Ideja2 and Ideja3 pass that identifier
''' through Serijski twice, Ideja3l reads the stored .lic file and UpisiIdeju3 writes one.
''' DajIdeju3g runs a separate scan of the Licence folders and returns 101, 102 or 0. The lists are
''' pipe-delimited strings that begin with a separator, so after Split index 0 is empty and the
''' loops start at 1.
''' </summary>
Module basUniverzalReg
    Dim gstrKorisnik As String = ""
    Dim gstrFirma As String = ""
    Dim gstrProgram As String = ""
    Dim gstrKomponenta As String = ""
    Dim gstrNacin As String = ""
    Dim gstrLokacija As String = ""
    Dim gstrUSBListaBrojeva As String = ""
    Dim gstrUSBListaSlova As String = ""
    Dim gstrMojaUSBStazaINiz As String = "" 'pojedinačni lopov
    Dim gstrPrvaUSBStazaINiz As String = "" 'prvi lopov
    Dim gstrMojCPU As String = ""
    Dim gstrIdeja1 As String = "" 'CPU ili mojaUSB
    Public gstrIdeja2 As String = ""
    Public gstrIdeja3 As String = ""
    Public gstrIdeja3l As String = "" 'kod iz fajla
    ''' <summary>
    ''' Result of DajIdeju3g: 101 for an HDD licence matching the first processor ID, 102 for a USB
    ''' licence matching a mass-storage serial, 0 when neither matches.
    ''' </summary>
    Public gintIdeja3g As Integer = 0
    ''' <summary>
    ''' Deadline in Environment.TickCount milliseconds, compared by DajIdeju3v.
    ''' </summary>
    Dim gintIdeja3v As Integer
    Public gstrImeKomponente As String = ""
    Public gintRedniKomponente As Short

    Public Sub PostaviKorisnika(ByVal strKorisnik As String)
        gstrKorisnik = strKorisnik
    End Sub

    Public Function DajKorisnika() As String
        Return gstrKorisnik
    End Function

    Public Sub PostaviFirmu(ByVal strFirma As String)
        gstrFirma = strFirma
    End Sub

    Public Sub PostaviProgram(ByVal strProgram As String)
        gstrProgram = strProgram
    End Sub

    Public Sub PostaviKomponentu(ByVal strKomponenta As String)
        gstrKomponenta = strKomponenta
    End Sub

    Public Sub PostaviNacin(ByVal strNacin As String)
        gstrNacin = strNacin
    End Sub

    Public Sub PostaviLokaciju(ByVal strLokacija As String)
        gstrLokacija = strLokacija
    End Sub

    Public Sub PostaviIdeju3v(ByVal intIdeja3v As Integer)
        gintIdeja3v = intIdeja3v
    End Sub

    ''' <summary>
    ''' Must run before Ideja1, Ideja1R and Ideja3g, because they split or copy these three lists,
    ''' and the HDD path uses gstrMojCPU as its identifier.
    ''' </summary>
    Public Sub OsnovniPodaci()
        gstrUSBListaSlova = DajUSBListuSlova()
        gstrUSBListaBrojeva = DajUSBListuBrojeva()
        gstrMojCPU = MojCPUNiz()
    End Sub

    ''' <summary>
    ''' Besides the identifier, this also sets gstrNacin and gstrLokacija, so it must come before
    ''' Ideja2, Ideja3, Ideja3l and UpisiIdeju3, which build keys and paths from them.
    ''' </summary>
    Public Sub Ideja1()
        gstrIdeja1 = DajIdeju1()
    End Sub

    ''' <summary>
    ''' Reads the mode already stored in gstrNacin rather than deciding it, so Ideja1 or
    ''' PostaviNacin has to run first.
    ''' </summary>
    Public Sub Ideja1R()
        gstrIdeja1 = DajIdeju1R()
    End Sub

    Public Sub Ideja2()
        gstrIdeja2 = DajIdeju2()
    End Sub

    ''' <summary>
    ''' Sets the first Serijski result directly instead of deriving it from gstrIdeja1.
    ''' </summary>
    Public Sub Ideja2R(ByVal strIdeja2 As String)
        gstrIdeja2 = strIdeja2
    End Sub

    ''' <summary>
    ''' Works from gstrIdeja2, so the order is Ideja1, then Ideja2 or Ideja2R, then Ideja3. The
    ''' result is Serijski applied twice to the identifier.
    ''' </summary>
    Public Sub Ideja3()
        gstrIdeja3 = DajIdeju3()
    End Sub

    Public Sub Ideja3l()
        gstrIdeja3l = DajIdeju3l()
    End Sub

    Public Sub Ideja3g()
        gintIdeja3g = DajIdeju3g()
    End Sub

    ''' <summary>
    ''' Reads gstrMojaUSBStazaINiz, formatted "path|serial", and picks one of three outcomes. A
    ''' company_program_component_UNI.lic file in that path gives the serial with mode UNI.
    ''' Otherwise, a path equal to App_Path gives the serial with mode USB. Otherwise the processor
    ''' list is used with mode HDD. Example: "E:\Prog))|SER1", App_Path "E:\Prog))" and no UNI file
    ''' gives "SER1", location E:\Prog)) and mode USB.
    ''' </summary>
    Private Function DajIdeju1() As String
        Dim strMojaStaza As String
        Dim strStazaNiz() As String
        Dim strStaza As String
        Dim strFajlHash As String
        Dim strNiz As String

        strStaza = gstrMojaUSBStazaINiz

        strMojaStaza = ""
        strNiz = ""

        'analiza staze-niza
        If strStaza <> "" Then
            ' A non-empty value must contain "|", or the read of index 1 below fails.
            strStazaNiz = Split(strStaza, "|")
            strMojaStaza = strStazaNiz(0)
            'ispitivanje da li je fajlUNI prisutan
            strFajlHash = strMojaStaza + "\" + gstrFirma + "_" + gstrProgram + "_" + gstrKomponenta + "_UNI.lic"
            ' The UNI file takes precedence, even when the program is not running from that USB
            ' path.
            If My.Computer.FileSystem.FileExists(strFajlHash) Then
                strNiz = strStazaNiz(1)
                PostaviLokaciju(strMojaStaza)
                PostaviNacin("UNI")
            Else
                'ispitivanje da li je program na prenosivom disku
                If strMojaStaza = App_Path() Then
                    ' The program runs from the recorded USB folder itself.
                    strNiz = strStazaNiz(1)
                    PostaviLokaciju(strMojaStaza)
                    PostaviNacin("USB")
                Else
                    ' Uses the whole processor string, including its leading separator and every
                    ' ID (for example "|ID1|ID2"), as the identifier.
                    strNiz = gstrMojCPU
                    PostaviLokaciju(App_Path())
                    PostaviNacin("HDD")
                End If
            End If
        Else
            ' With no recorded USB path, the HDD mode and the processor list apply.
            strNiz = gstrMojCPU
            PostaviLokaciju(App_Path())
            PostaviNacin("HDD")
        End If

        Return strNiz

    End Function

    ''' <summary>
    ''' Rebuilds the identifier from the mode already in gstrNacin. UNI and USB prefer the current
    ''' USB path and fall back to the first one seen. If both are empty it returns "" and leaves the
    ''' location as it was. HDD uses App_Path and the processor list. Any other mode returns "".
    ''' </summary>
    Private Function DajIdeju1R() As String
        Dim strStazaNiz() As String
        Dim strNiz As String
        Dim strMojaStaza As String

        Dim strMojaUSBStazaINiz As String = ""
        Dim strPrvaUSBStazaINiz As String = ""
        Dim strNacin As String
        Dim strMojCPU As String

        strMojaStaza = ""
        strMojCPU = ""

        strNacin = gstrNacin

        Select Case strNacin
            Case "UNI", "USB"
                'ispitivanje da li je trenutna USB staza snimljena
                strMojaUSBStazaINiz = gstrMojaUSBStazaINiz
                If strMojaUSBStazaINiz <> "" Then
                    strStazaNiz = Split(strMojaUSBStazaINiz, "|")
                    strMojaStaza = strStazaNiz(0)
                    strMojCPU = strStazaNiz(1)
                    PostaviLokaciju(strMojaStaza)
                Else
                    'ispitivanje da li je prva USB staza snimljena
                    strPrvaUSBStazaINiz = gstrPrvaUSBStazaINiz
                    ' Falls back to the first path recorded by MojaUSBStazaINiz, whether or not
                    ' that folder was found.
                    If strPrvaUSBStazaINiz <> "" Then
                        strStazaNiz = Split(strPrvaUSBStazaINiz, "|")
                        strMojaStaza = strStazaNiz(0)
                        strMojCPU = strStazaNiz(1)
                        PostaviLokaciju(strMojaStaza)
                    End If

                End If
            Case "HDD"
                strMojaStaza = App_Path()
                strMojCPU = gstrMojCPU
                PostaviLokaciju(strMojaStaza)
        End Select
        strNiz = strMojCPU
        Return strNiz

    End Function

    ''' <summary>
    ''' First Serijski pass. The key part is company, program, component and the mode chosen by
    ''' Ideja1.
    ''' </summary>
    Private Function DajIdeju2() As String
        Return Serijski(gstrIdeja1, gstrFirma, gstrProgram, gstrKomponenta, gstrNacin)

    End Function

    ''' <summary>
    ''' Second pass over the first pass, giving the same double chain that DajIdeju3g compares with
    ''' file contents.
    ''' </summary>
    Private Function DajIdeju3() As String
        Return Serijski(gstrIdeja2, gstrFirma, gstrProgram, gstrKomponenta, gstrNacin)

    End Function

    Private Function DajIdeju3l() As String
        ' Same location and name pattern that UpisiIdeju3 writes for a Kupac user, so this reads
        ' back what registration stored.
        Dim strStazaFajla As String = StazaFajla(gstrLokacija, gstrFirma, gstrProgram, gstrKomponenta, gstrNacin)
        Return TekstIzFajla(strStazaFajla)
    End Function

    ''' <summary>
    ''' Uses the drive letter of App_Path to decide whether the program runs from a removable drive.
    ''' On a removable drive, it accepts X:\Insert programi\Licence\..._USB.lic when its text equals
    ''' the double Serijski of any mass-storage serial, giving 102. Otherwise it first tries an HDD
    ''' file beside the parent of App_Path against the first processor ID, giving 101. It then scans
    ''' every removable letter for a USB file, giving 102. Anything else gives 0.
    ''' </summary>
    Private Function DajIdeju3g() As Integer
        Dim strNiz() As String
        Dim strSlova() As String
        Dim strCPU() As String
        Dim intRez As Integer
        Dim intLokalni As Boolean
        Dim intI, intB, intJ As Integer
        Dim strStaza, strBroj As String
        Dim strLokacija, strFirma, strProgram, strKomponenta, strSlovoKorisnickogDiska As String
        Dim strUsername1, strUsername2, strNacin, strMojaStaza, strFajlHash, strTekstFajlHash As String

        strFajlHash = ""
        strStaza = ""

        strSlova = Split(gstrUSBListaSlova, "|")
        strNiz = Split(gstrUSBListaBrojeva, "|")
        strCPU = Split(gstrMojCPU, "|")

        strFirma = gstrFirma
        strProgram = gstrProgram
        strKomponenta = gstrKomponenta

        strMojaStaza = App_Path()
        ' Only the first character is kept. A path such as "D:\Apps\Prog" gives "D", which is
        ' compared with entries such as "E" from DajUSBListuSlova.
        strSlovoKorisnickogDiska = Left(strMojaStaza, 1)

        'ispitivanje usb diska
        intLokalni = False
        ' When no removable drive exists, Split of "" has UBound 0, so the loop does not run and
        ' the HDD branch is taken.
        For intB = 1 To UBound(strSlova)
            If strSlova(intB) = strSlovoKorisnickogDiska Then
                intLokalni = True
                Exit For
            End If
        Next intB

        If intLokalni Then
            'USB instalacija
            strLokacija = strSlovoKorisnickogDiska + ":" + "\" + "Insert programi"
            ' Example: letter E gives E:\Insert
            ' programi\Licence\Company_Program_Component_USB.lic.
            strStaza = strLokacija + "\" + "Licence"
            strNacin = "USB"
            strFajlHash = ImeFajla(strFirma, strProgram, strKomponenta, strNacin)
            strStaza = strStaza + "\" + strFajlHash
            'ispitivanje da li je fajl sa sačuvanim hash-om osnovne licence prisutan
            If My.Computer.FileSystem.FileExists(strStaza) Then
                'ispitivanje osnovne licence
                strTekstFajlHash = TekstIzFajla(strStaza)
                ' Any attached mass-storage serial may match, not necessarily the serial of the
                ' drive the program runs from.
                For intB = 1 To UBound(strNiz)
                    strBroj = strNiz(intB)
                    strUsername1 = Serijski(strBroj, strFirma, strProgram, strKomponenta, strNacin)
                    strUsername2 = Serijski(strUsername1, strFirma, strProgram, strKomponenta, strNacin)
                    If strUsername2 = strTekstFajlHash Then
                        intRez = 0
                        intRez = 102
                        Return intRez
                    End If
                Next intB
            End If
        Else
            'HDD instalacija
            strLokacija = Left(strMojaStaza, InStrRev(strMojaStaza, "\") - 1)
            ' strLokacija is the parent of App_Path, so "C:\Apps\Prog" gives
            ' C:\Apps\Licence\..._HDD.lic. App_Path must contain a backslash for the Left call
            ' above.
            strStaza = strLokacija + "\" + "Licence"
            strNacin = "HDD"
            strFajlHash = ImeFajla(strFirma, strProgram, strKomponenta, strNacin)
            strStaza = strStaza + "\" + strFajlHash
            'ispitivanje da li je fajl sa hash-om prisutan za siguran CPU
            If My.Computer.FileSystem.FileExists(strStaza) Then
                strTekstFajlHash = TekstIzFajla(strStaza)
                ' Only the first processor ID is tried. The list must hold at least one ID, since
                ' index 1 is read.
                strBroj = strCPU(1)
                strUsername1 = Serijski(strBroj, strFirma, strProgram, strKomponenta, strNacin)
                strUsername2 = Serijski(strUsername1, strFirma, strProgram, strKomponenta, strNacin)
                'ispitivanje sigurnog CPU
                If strUsername2 = strTekstFajlHash Then
                    intRez = 101
                    Return intRez
                End If
            End If
            'ispitivanje osnovne licence
            strNacin = "USB"
            ' An HDD install still accepts a USB-mode licence found on any removable drive, keyed
            ' with the USB mode string.
            strFajlHash = ImeFajla(strFirma, strProgram, strKomponenta, strNacin)
            For intJ = 1 To UBound(strSlova)
                strLokacija = strSlova(intJ) + ":" + "\" + "Insert programi"
                strStaza = strLokacija + "\" + "Licence"
                strStaza = strStaza + "\" + strFajlHash
                'ispitivanje da li je fajl sa snimljenim hash-om osnovne licence prisutan
                If My.Computer.FileSystem.FileExists(strStaza) Then
                    strTekstFajlHash = TekstIzFajla(strStaza)
                    For intI = 1 To UBound(strNiz)
                        strBroj = strNiz(intI)
                        strUsername1 = Serijski(strBroj, strFirma, strProgram, strKomponenta, strNacin)
                        strUsername2 = Serijski(strUsername1, strFirma, strProgram, strKomponenta, strNacin)
                        If strUsername2 = strTekstFajlHash Then
                            intRez = 102
                            Return intRez
                        End If
                    Next intI
                End If
            Next intJ
        End If

        intRez = 0
        Return intRez

    End Function

    ''' <summary>
    ''' True while the stored deadline is still ahead of the tick counter. Example: a deadline of
    ''' 10000 and a TickCount of 4000 give 6000 &gt; 0, so True. At 12000 the result is False.
    ''' </summary>
    Public Function DajIdeju3v() As Boolean
        If gintIdeja3v - Environment.TickCount > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function MojaUSBStazaINiz() As String
        Dim strNiz() As String
        Dim strLista() As String
        Dim intI As Integer
        Dim intC As Integer
        Dim strNiz1 As String
        Dim strNizSlovo As String
        Dim strUSBStazaSlova As String
        Dim strUSBSlovo As String
        Dim strUSBStazaNiz As String
        Dim strUSBBroj As String

        'USBStazaNiz = poziciono spremanje usb staze
        'strUSBStazaSlova - usb staza sa prvim dostupnim slovom
        'strUSBStazaNiz - usb staza sa brojem USB diska

        strLista = Split(gstrUSBListaBrojeva, vbCrLf)
        intC = UBound(strLista)
        strNiz1 = ""
        strNizSlovo = ""
        strUSBStazaSlova = ""
        strUSBSlovo = ""
        strUSBBroj = ""

        For intI = 1 To intC
            strNiz1 = strLista(intI)
            strNiz = Split(strNiz1, "|")
            ' The first listed device is recorded as the fallback path for DajIdeju1R, even if its
            ' folder does not exist.
            If intI = 1 Then
                'predlaganje prve USB staze
                gstrPrvaUSBStazaINiz = strNiz(1) + "\" + gstrProgram + "))|" + strNiz(2)
            End If
            strNizSlovo = strNiz(1)
            strUSBStazaSlova = strNizSlovo + "\" + gstrProgram + "))"
            'ispitivanje postojanje trenutne USB staze
            If My.Computer.FileSystem.DirectoryExists(strUSBStazaSlova) Then
                ' The loop stops at the first existing folder, so earlier drives in the list win.
                strUSBSlovo = strUSBStazaSlova
                strUSBBroj = strNiz(2)
                Exit For
            End If
        Next intI

        If strUSBSlovo <> "" Then
            strUSBStazaNiz = strUSBSlovo + "|" + strUSBBroj
        Else
            strUSBStazaNiz = ""
        End If

        Return strUSBStazaNiz

    End Function

    ''' <summary>
    ''' Returns the first non-empty ProcessorID that WMI reports, or "" when none has one.
    ''' </summary>
    Private Function M1ojCPUNiz() As String
        'Access Windows for System Information
        Dim objOS As System.Management.ManagementObject
        Dim colOS As System.Management.ManagementObjectCollection
        Dim objOSSearch As System.Management.ManagementObjectSearcher
        Dim strMojCPU As String

        strMojCPU = ""

        objOSSearch = New System.Management.ManagementObjectSearcher("Select * From Win32_Processor")
        colOS = objOSSearch.Get

        For Each objOS In colOS
            strMojCPU = objOS("ProcessorID")
            If strMojCPU <> "" Then
                Return strMojCPU
            End If
        Next objOS

        Return ""

    End Function

    ''' <summary>
    ''' Walks WMI from each physical disk through its partitions to its logical disks, using late
    ''' binding. For each removable logical disk it appends vbCrLf, "|", the drive ID such as "E:",
    ''' "|" and the serial taken from the disk's PNPDeviceID.
    ''' </summary>
    Private Function D1ajUSBListu() As String

        Dim gstrComputer As String = "."  ' <-- value for local computer
        Dim lisOne As Object
        Dim Partition As Object
        Dim LogicalDisk As Object
        Dim strDriveDeviceID As String
        Dim strSerialNo As String
        Dim strCapt As String
        Dim GetWMI As Object
        Dim Query As Object
        Dim ColOne As Object
        Dim ColTwo As Object
        Dim strIsember As String = ""

        ' Connect to root/CIMV2 namespace on gstrComputer.
        GetWMI = GetObject("winmgmts:{impersonationLevel=Impersonate}!//" & gstrComputer)

        ' Retrieve collection of all disk drives.
        ColOne = GetWMI.ExecQuery("SELECT Caption, DeviceID,PNPDeviceID FROM Win32_DiskDrive")

        For Each lisOne In ColOne
            strSerialNo = lisOne.PNPDeviceID

            Query = "ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & lisOne.deviceid & "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition"
            ColTwo = GetWMI.ExecQuery(Query)

            For Each Partition In ColTwo
                For Each LogicalDisk In GetWMI.ExecQuery("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & Partition.deviceid & "'} WHERE AssocClass = Win32_LogicalDiskToPartition")
                    With LogicalDisk
                        ' In Win32_LogicalDisk, DriveType 2 means a removable disk.
                        If .DriveType = 2 Then
                            strCapt = formatSerialNo(strSerialNo)
                            strDriveDeviceID = .deviceid
                            strIsember = strIsember & vbCrLf & "|" & strDriveDeviceID & "|" & strCapt
                        End If

                    End With
                Next
            Next
        Next

        Return strIsember

    End Function

    ''' <summary>
    ''' Takes the last backslash-separated segment of the PnP ID and splits it on "&amp;". It
    ''' returns the second-to-last piece when there are several, otherwise the whole segment.
    ''' Example: "USBSTOR\DISK&amp;VEN_X\ABC123&amp;0" gives segment "ABC123&amp;0", then "ABC123".
    ''' </summary>
    Private Function formatSerialNo(ByVal PnPID As String) As String
        Dim split1, split2 As Object
        Dim serial As String

        ' parse serial number from Plug n' Play ID string
        split1 = Split(PnPID, "\")
        split2 = Split(split1(UBound(split1)), "&")
        If UBound(split2) > 0 Then
            serial = split2(UBound(split2) - 1)
        Else
            serial = split2(UBound(split2))
        End If

        ' return formatted serial number
        Return serial

    End Function

    ''' <summary>
    ''' Produces an 8-character code from the identifier. The identifier goes to a temp file,
    ''' Enkripcija writes its output to a second temp file using company, program, component and
    ''' mode as the key, and that text is read back. Its character codes are then folded into 8
    ''' sums, each mapped onto the 62-character alphabet.
    ''' </summary>
    Private Function Serijski(ByVal strIdentifikacioni As String, ByVal strFirma As String, ByVal strProgram As String, _
                              ByVal strKomponenta As String, ByVal strNacin As String) As String
        Dim strNiz As String
        Dim strPermitovaniZnaci As String
        Dim intDuzinaBaze As Integer
        Dim intNizovi() As Integer
        Dim intBrojNizova As Integer
        Dim intTajmer, intDuzinaNiza, intI As Integer
        Dim intPozicija, intNizIndex As Integer
        Dim strPuniIdentifikacioni As String

        'serial licence
        '---------------

        'niz - konačan niz
        'strPermitovaniZnaci - ulazni string na osnovu koga se kreira niz
        'Puniidentifikacioni - kriptovani identifikacioni, koji je ulazni za niz

        strPermitovaniZnaci = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"

        intDuzinaBaze = Len(strPermitovaniZnaci)

        ' The key changes with the mode, so the same identifier gives different codes for UNI, USB
        ' and HDD.
        strPuniIdentifikacioni = strFirma & strProgram & strKomponenta & strNacin

        Dim strUnosni As String = My.Computer.FileSystem.GetTempFileName()
        Call TekstUFajl(strUnosni, strIdentifikacioni, 3)

        Dim strKodirani As String = My.Computer.FileSystem.GetTempFileName()
        Call Enkripcija(strUnosni, strKodirani, strPuniIdentifikacioni)

        ' From here on, this variable holds the text read back from the Enkripcija output, not the
        ' key.
        strPuniIdentifikacioni = TekstIzFajla(strKodirani)

        strNiz = ""

        intDuzinaNiza = Len(strPuniIdentifikacioni)
        intBrojNizova = 8
        ReDim intNizovi(intBrojNizova - 1)

        'punjenje bafera sa sumom Ascii vrednosti
        For intTajmer = 1 To intDuzinaNiza
            ' Character n goes to bucket n mod 8, so characters 1 to 7 fill buckets 1 to 7 and
            ' character 8 fills bucket 0. Empty text leaves every sum at 0 and gives "aaaaaaaa".
            intPozicija = intTajmer Mod intBrojNizova
            intNizovi(intPozicija) = intNizovi(intPozicija) + AscW(Mid(strPuniIdentifikacioni, intTajmer, 1))
        Next

        'promena vrednosti niza u skup ascii vrednosti permitovanog stringa
        Dim strUnos As String
        For intI = 0 To intBrojNizova - 1
            intNizIndex = intNizovi(intI)
            intNizIndex = intNizIndex Mod intDuzinaBaze
            ' Mid is 1-based. Example: a sum of 100 gives 100 mod 62 = 38, then 39, which is "M"
            ' (a to z take 1 to 26, and A is 27).
            intNizIndex = intNizIndex + 1
            strUnos = Mid(strPermitovaniZnaci, intNizIndex, 1)
            strNiz = strNiz + strUnos
        Next

        My.Computer.FileSystem.DeleteFile(strUnosni)
        My.Computer.FileSystem.DeleteFile(strKodirani)

        Return strNiz

    End Function

    ''' <summary>
    ''' For Kupac, the supplied code must equal gstrIdeja3 from Ideja3. A mismatch shows an error
    ''' and returns False. A match creates the location folder if needed, writes the code to the
    ''' StazaFajla path and returns True. For Vlasnik, the code is written beside App_Path without
    ''' comparison. Any other user value returns the default False.
    ''' </summary>
    Public Function UpisiIdeju3(ByVal strIdeja3 As String) As Boolean
        Dim strFajlLicence As String = ""

        Select Case gstrKorisnik
            Case "Kupac"
                strFajlLicence = StazaFajla(gstrLokacija, gstrFirma, gstrProgram, gstrKomponenta, gstrNacin)
                If strIdeja3 <> gstrIdeja3 Then
                    MsgBox("Greška kod registrovanja!", MsgBoxStyle.OkOnly, "Registrovanje")
                    UpisiIdeju3 = False
                    Exit Function
                Else
                    If Not My.Computer.FileSystem.DirectoryExists(gstrLokacija) Then
                        My.Computer.FileSystem.CreateDirectory(gstrLokacija)
                    End If
                    Call TekstUFajl(strFajlLicence, strIdeja3, 1)
                    MsgBox(gstrProgram + " " + gstrKomponenta + vbCrLf + "je registrovan", MsgBoxStyle.OkOnly, "Registrovanje")
                    UpisiIdeju3 = True
                End If
            Case "Vlasnik"
                ' Unlike the Kupac path, this one ignores gstrLokacija and always uses the
                ' application folder.
                strFajlLicence = App_Path() + "\" + gstrFirma + "_" + gstrProgram + "_" + gstrKomponenta + "_" + gstrNacin + ".lic"
                Call TekstUFajl(strFajlLicence, strIdeja3, 1)
                UpisiIdeju3 = True
        End Select
    End Function

    Private Function StazaFajla(ByVal strLokacija As String, ByVal strFirma As String, ByVal strProgram As String, _
        ByVal strKomponenta As String, ByVal strNacin As String) As String
        Dim strStaza As String = ""
        ' Example: "D:\Lic", "Co", "Prog", "Main", "HDD" gives D:\Lic\Co_Prog_Main_HDD.lic.
        strStaza = strLokacija + "\" + strFirma + "_" + strProgram + "_" + strKomponenta + "_" + strNacin + ".lic"
        StazaFajla = strStaza

    End Function

    Private Function ImeFajla(ByVal strFirma As String, ByVal strProgram As String, _
        ByVal strKomponenta As String, ByVal strNacin As String) As String
        Dim strImeFajla As String = ""
        ' Same name pattern as StazaFajla but without the folder, for callers that build their own
        ' Licence directory.
        strImeFajla = strFirma + "_" + strProgram + "_" + strKomponenta + "_" + strNacin + ".lic"
        ImeFajla = strImeFajla

    End Function

    Public Sub Provera()
        Dim strPoruka As String = ""
        ' Collects the main fields, one per line, into a local text.
        strPoruka = strPoruka + "firma " + gstrFirma + vbCrLf _
                + "program " + gstrProgram + vbCrLf _
                + "komponenta " + gstrKomponenta + vbCrLf _
                + "nacin " + gstrNacin + vbCrLf _
                + "ideja1 " + gstrIdeja1 + vbCrLf _
                + "ideja2 " + gstrIdeja2 + vbCrLf _
                + "ideja3 " + gstrIdeja3 + vbCrLf _
                + "ideja3l " + gstrIdeja3l + vbCrLf _
                + "korisnik " + gstrKorisnik + vbCrLf _
                + "USBLista " + gstrUSBListaBrojeva + vbCrLf _
                + "MojaUSBStazaINiz " + gstrMojaUSBStazaINiz + vbCrLf _
                + "PrvaUSBStazaINiz " + gstrPrvaUSBStazaINiz + vbCrLf _
                + "----------" + vbCrLf
    End Sub

    ''' <summary>
    ''' Static fields keep an elapsed-time log across calls. Operation 0 logs the milliseconds since
    ''' the previous call, 1 resets the baseline and logs 0, and 2 returns without logging. Example:
    ''' a reset at 5000 and then an operation-0 call at 5300 appends "step 300".
    ''' </summary>
    Public Sub Vreme(ByVal strPoruka As String, Optional ByVal intOperacija As Integer = 0)
        Static strVreme As String = ""
        Static lngStaroVreme As Long

        Dim strSlova As String = ""
        Dim lngTrenutnoVreme As Long

        Select Case intOperacija
            Case 0
                lngTrenutnoVreme = Environment.TickCount
                ' On the first call without a reset, the baseline is 0, so the whole tick count is
                ' logged.
                strSlova = Format(lngTrenutnoVreme - lngStaroVreme)
                lngStaroVreme = lngTrenutnoVreme

            Case 1
                lngTrenutnoVreme = Environment.TickCount
                strSlova = Format(0)
                lngStaroVreme = lngTrenutnoVreme

            Case 2
                Exit Sub
        End Select


        strVreme = strVreme + strPoruka + " " + strSlova + vbCrLf

    End Sub

    ''' <summary>
    ''' Returns the letters of removable drives as "|E|F". Asc &gt; 66 skips A and B, so only
    ''' letters from C upward are listed.
    ''' </summary>
    Private Function DajUSBListuSlova() As String
        Dim Drive() As String = Environment.GetLogicalDrives
        Dim di() As System.IO.DriveInfo
        Dim intI, intTyp, intBrojDiskova As Integer
        Dim strIsember, strSlovo, strPotSlovo As String

        di = System.IO.DriveInfo.GetDrives
        intBrojDiskova = UBound(di)
        intI = 0
        strIsember = ""
        strSlovo = ""
        strPotSlovo = ""
        For intI = 0 To intBrojDiskova

            intTyp = di(intI).DriveType
            Select Case intTyp
                Case 2  'Otkrivanje USB diskova kao removable
                    strSlovo = di(intI).Name
                    strPotSlovo = Left(strSlovo, 1)
                    If Asc(strPotSlovo) > 66 Then strIsember = strIsember + "|" + strPotSlovo

            End Select
        Next
        Return strIsember

    End Function

    ''' <summary>
    ''' Always returns "". The path and serial text gathered from Win32_OperatingSystem stays local.
    ''' </summary>
    Public Function N1oviSerial() As String
        'Access Windows for System Information
        Dim objOS As System.Management.ManagementObject
        Dim colOS As System.Management.ManagementObjectCollection
        Dim objOSSearch As System.Management.ManagementObjectSearcher

        'Get the Windows and then the Serial Number.
        Dim Windows As String
        Windows = ""

        'obtain information about your Windows operating system
        objOSSearch = New System.Management.ManagementObjectSearcher("Select * From Win32_OperatingSystem")
        colOS = objOSSearch.Get

        'parse the information for the Path and Serial Number
        For Each objOS In colOS
            Windows += objOS.Path.ToString + vbCrLf
            Windows = Windows & objOS.Item("SerialNumber") & vbCrLf
        Next objOS

        'perform cleanup
        objOSSearch.Dispose()
        objOSSearch = Nothing
        objOS.Dispose()
        objOS = Nothing

        Return ""

    End Function

    ''' <summary>
    ''' Always returns "". The controller IDs are only accumulated locally.
    ''' </summary>
    Public Function N2oviSerial() As String
        Dim objSrch As System.Management.ManagementObjectSearcher
        Dim Out As System.Management.ManagementObject
        Dim usbTree As String = ""
        Dim usbDeviceID As String = ""

        ' Create a WMI query to enumerate USB controllers
        objSrch = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_UsbController")
        For Each Out In objSrch.Get()
            usbDeviceID = Out.Properties("PNPDeviceID").Value
            usbTree = usbTree & usbDeviceID & vbCrLf
        Next Out

        Return ""

    End Function

    ''' <summary>
    ''' Keeps only hubs whose Caption is exactly "USB Mass Storage Device" and appends each serial
    ''' from formatSerialNo, giving "|SER1|SER2". The result is "" when none match.
    ''' </summary>
    Public Function DajUSBListuBrojeva() As String

        Dim objSrch As System.Management.ManagementObjectSearcher
        Dim Out As System.Management.ManagementObject
        Dim usbTree As String = ""
        Dim tree1 As String = ""
        Dim usbDeviceID As String = ""
        Dim usbDeviceSerialNo As String = ""

        ' Create a WMI query to enumerate USB hubs
        objSrch = New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_USBHub")
        For Each Out In objSrch.Get()
            usbTree = Out.Properties("Caption").Value
            If usbTree = "USB Mass Storage Device" Then
                usbDeviceID = Out.Properties("PNPDeviceID").Value
                usbDeviceSerialNo = formatSerialNo(usbDeviceID)
                tree1 = tree1 & "|" & usbDeviceSerialNo
            End If
        Next Out

        Return tree1

    End Function

    ''' <summary>
    ''' Returns one "|"-prefixed ID per processor object, for example "|ID1|ID2". DajIdeju3g reads
    ''' index 1, and DajIdeju1 uses the whole string as the HDD identifier.
    ''' </summary>
    Private Function MojCPUNiz() As String
        'Access Windows for System Information
        Dim objSrch As System.Management.ManagementObjectSearcher
        Dim Out As System.Management.ManagementObject
        Dim tree As String = ""
        Dim sSerial As String = ""

        objSrch = New System.Management.ManagementObjectSearcher("SELECT ProcessorId FROM Win32_Processor")

        For Each Out In objSrch.Get()
            sSerial = Out.Properties("ProcessorId").Value
            tree = tree & "|" & sSerial
        Next

        Return tree

    End Function

End Module
