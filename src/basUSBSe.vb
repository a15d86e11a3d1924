Module basUSBSe

    Sub Testiranje()

        Dim i As Integer

        Dim str As String

        ' With i fixed at 2, only the USB listing case runs.
        i = 2

        Select Case i

            Case 1

            Case 2

                'Serial is supplied based on USB Drive Serial number. 
                'Get this through the USBLista function.
                str = USBLista()
                TekstUFajl(App_Path() & "\zapis.txt", str, 3)
                MsgBox(str)

            Case Else
        End Select




    End Sub

    Function USBLista() As String

        'com_var - default server is the local computer
        Dim com_var As String = "."

        Dim collection_var, item_var, part_var, c
        Dim device_id As String 'device id for dependent device
        Dim strCall 'string to execute assocaitor call
        Dim strCaption As String
        Dim strSerialNo As String

        Dim strTotal As String

        strTotal = ""

        Dim strVratiti As String

        Dim wmi_var = GetObject("winmgmts:{impersonationLevel=Impersonate}!//" & com_var)

        For Each item_var In wmi_var.ExecQuery("SELECT Caption, DeviceID,PNPDeviceID FROM Win32_DiskDrive")
            'Captions in WMI return for CDROM drive is the drive letter and volume label, for the HDs it is the 
            'manufacture and model number Ex "IC35L080AVVA07-0          VA6OA50A"

            device_id = item_var.PNPDeviceID

            'get the incoming call right for the devic id passed in and the DiskDrive call
            strCall = "ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & item_var.deviceid & "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition"

            collection_var = wmi_var.ExecQuery(strCall)


            'for each DiskPartion get the associated logical disk for the logical drive letter
            For Each part_var In collection_var

                For Each c In wmi_var.ExecQuery("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & part_var.deviceid & "'} WHERE AssocClass = Win32_LogicalDiskToPartition")

                    'only want removable drives, not fixed, floppy or CD
                    'Floppy and CD-ROM drive have the control serial number in the volume name
                    'Removable hard drive have the manufacturing hard drive serial number in the volume name

                    If c.DriveType = 2 Then 'if USB drive

                        ' The serial comes from the disk's PNPDeviceID, so every partition of one
                        ' disk reports the same serial.
                        strSerialNo = formatSerialNo(device_id)

                        strCaption = c.deviceid 'drive letter of removable drive

                        ' Each entry starts with vbCrLf, so the result begins with an empty line.
                        ' With no removable drives, the result is "".
                        strTotal = strTotal & vbCrLf & "|" & strCaption & "|" & strSerialNo
                    End If


                Next
            Next
        Next

        strVratiti = strTotal

        USBLista = strVratiti

    End Function


    Function formatSerialNo(ByVal PnPID As String) As String

        'vraca poslednji deo cudnog jednistvenog naziva serijski broj
        Dim arr As Object
        Dim arrNaziv As Object
        arr = Split(PnPID, "\")

        arrNaziv = Split(arr(UBound(arr)), "&")
        ' From a last segment such as "ABC123&0", this takes the part before the final "&"
        ' ("ABC123"). Without an "&", the whole segment is used.
        If UBound(arrNaziv) > 0 Then
            formatSerialNo = arrNaziv(UBound(arrNaziv) - 1)
        Else
            formatSerialNo = arrNaziv(UBound(arrNaziv))
        End If

    End Function


    Private Function Serijski(ByRef strIdentifikacioni As String, ByVal strFirma As String, ByVal strProgram As String, ByVal strKomponenta As String) As String

        'serial Produces serial number based on GUID number and strGUID

        Dim p2 As Integer   'pointer 2
        Dim dsgt As Integer   'digit
        Dim tmp As String
        Dim GUID As String
        Dim ckey As String
        Dim serial As String

        Dim strCiste As String
        Dim strEnkri As String
        Dim strCustomer As String


        GUID = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ" & _
            "0123456789"

        ckey = strFirma & strProgram & strKomponenta

        ' Both temporary files are deleted once the serial is built.
        strCiste = My.Computer.FileSystem.GetTempFileName
        Call TekstUFajl(strCiste, strIdentifikacioni, 3)

        'enkriptuje se options sve da bi se licenca ne bi lako izmanipulisala
        strEnkri = My.Computer.FileSystem.GetTempFileName
        Call Enkripcija(strCiste, strEnkri, ckey)

        'preuzmu se podaci za kreiranje customer number
        strCustomer = TekstIzFajla(strEnkri)

        serial = ""

        Dim p1 As Integer = 8
        strCustomer = strCustomer & "0000000000"

        ' The ten zeros guarantee at least ten characters, so eight characters from position 3
        ' always exist; an empty encrypted file gives "00000000".
        strCustomer = Mid(strCustomer, 3, p1)


        For p2 = 1 To p1

            dsgt = dsgt + AscW(Mid(strCustomer, p2, 1))
            ' The sum carries over from earlier characters, so each output character depends on
            ' all the ones before it. Mod 62 + 1 keeps the index in 1..62, the length of GUID.
            ' Example: 0 + AscW("0") = 48, 48 Mod 62 + 1 = 49, which selects "W".
            dsgt = dsgt Mod 62 + 1
            tmp = Mid(GUID, dsgt, 1)
            serial = serial & tmp

        Next

        'brise se CustomerNo ako je napravljen fajl
        My.Computer.FileSystem.DeleteFile(strCiste)
        'brise se fajl enkriptovani
        My.Computer.FileSystem.DeleteFile(strEnkri)

        Serijski = serial

    End Function

    Function NapraviLicencniFajl(ByVal strSerijski As String, ByVal strProgram As String, ByVal strKomponenta As String) As String

        Dim strPath As String

        strPath = App_Path()

        strPath = strPath & "\" & strProgram & "_" & strKomponenta & ".lic"

        Call TekstUFajl(strPath, strSerijski, 1)

        ' This always returns an empty string.
        NapraviLicencniFajl = ""

        Return NapraviLicencniFajl


    End Function

    Function StazaIID(ByVal strProgram As String) As String


        Dim arr() As String
        Dim arrL() As String

        Dim strRet As String
        Dim strIID As String
        Dim strVol As String
        Dim strUSBList As String
        Dim strUSBVol As String
        Dim strUSBIID As String

        Dim intBr As Integer
        Dim intRet As Integer


        strUSBList = USBLista()

        arr = Split(strUSBList, vbCrLf)

        intRet = UBound(arr)

        strRet = ""
        strVol = ""
        strIID = ""
        strUSBVol = ""
        strUSBIID = ""

        ' The loop starts at 1 to skip the empty element before the first vbCrLf. With no drives,
        ' UBound is 0 and the loop does not run.
        For intBr = 1 To intRet

            strRet = arr(intBr)

            arrL = Split(strRet, "|")

            strVol = arrL(1)

            strIID = strVol & "\" & strProgram & "))"

            If My.Computer.FileSystem.DirectoryExists(strIID) Then
                strUSBVol = strIID
                ' The first drive holding the folder wins.
                strUSBIID = arrL(2)
                Exit For
            End If

        Next


        ' When no drive matches, this returns just "|".
        StazaIID = strUSBVol & "|" & strUSBIID

    End Function


    Function MojCPUID() As String

        Dim oProcessor As Management.ManagementObject
        Dim oProcessors As Management.ManagementObjectCollection
        Dim oSearcher As New Management.ManagementObjectSearcher("Select * From Win32_Processor")
        Dim cCPUID As String

        cCPUID = ""

        oProcessors = oSearcher.Get()

        For Each oProcessor In oProcessors

            cCPUID = oProcessor("ProcessorID")

            ' The first processor with a non-empty ProcessorID is used. If there is none, the
            ' result is "".
            If Not cCPUID = "" Then

                MojCPUID = cCPUID
                Exit Function

            End If

        Next

        MojCPUID = ""


    End Function

End Module
