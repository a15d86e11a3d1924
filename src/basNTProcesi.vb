' Returns the full path of a running process whose main executable path contains "jfw.exe", or an
' empty string if none matches. It lists process IDs through psapi, opens each one, reads the file
' name of its first module, and closes the handle before moving on or returning.
Option Strict Off
Option Explicit On
Module basNTProcesi
    'Constants
    Public Const PROCESS_QUERY_INFORMATION As Short = 1024
    Public Const PROCESS_VM_READ As Short = 16
    Public Const MAX_PATH As Short = 260
    'Declares
    Declare Function CloseHandle Lib "Kernel32.dll" (ByVal Handle As Integer) As Integer
    Declare Function OpenProcess Lib "Kernel32.dll" (ByVal dwDesiredAccessas As Integer, ByVal bInheritHandle As Integer, ByVal dwProcId As Integer) As Integer
    Declare Function EnumProcesses Lib "psapi.dll" (ByRef lpidProcess As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer
    Declare Function GetModuleFileNameExA Lib "psapi.dll" (ByVal hProcess As Integer, ByVal hModule As Integer, ByVal ModuleName As String, ByVal nSize As Integer) As Integer
    Declare Function EnumProcessModules Lib "psapi.dll" (ByVal hProcess As Integer, ByRef lphModule As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer
    Function GetActiveJawsPath() As String
        Dim cbNeededModules As Integer
        Dim Ret As Integer
        Dim cb As Integer
        Dim cbNeeded As Integer
        Dim I As Integer
        Dim hProcess As Integer
        Dim hModule(200) As Integer
        Dim cbProc As Integer
        Dim lphprocess(0) As Integer
        Dim ModuleName As String
        Dim nSize As Integer
        ' cb doubles until the byte count returned is below the buffer size, which means all IDs
        ' fit; with 40 processes (160 bytes), cb goes 16, 32, 64, 128, 256 and stops there.
        cb = 8
        cbNeeded = 96
        Do While cb <= cbNeeded
            cb = cb * 2
            ' Slots are filled from index 1, so cb/4 is the last index and the buffer passed holds
            ' exactly cb bytes.
            ReDim lphprocess(cb / 4)
            Ret = EnumProcesses(lphprocess(1), cb, cbNeeded)
        Loop
        cbProc = cbNeeded / 4
        For I = 1 To cbProc
            hProcess = OpenProcess(PROCESS_QUERY_INFORMATION + PROCESS_VM_READ, 0, lphprocess(I))
            If hProcess Then
                ' 200 bytes holds 50 module handles; the first one is the process's executable.
                Ret = EnumProcessModules(hProcess, hModule(1), 200, cbNeededModules)
                If Ret Then
                    ModuleName = Space(MAX_PATH)
                    nSize = MAX_PATH
                    Ret = GetModuleFileNameExA(hProcess, hModule(1), ModuleName, nSize)
                    ' Ret is the number of characters copied, so this trims the space padding.
                    ModuleName = Left(ModuleName, Ret)
                    ' InStr uses binary comparison by default, so this match is case-sensitive.
                    If InStr(ModuleName, "jfw.exe") > 0 Then
                        Ret = CloseHandle(hProcess)
                        GetActiveJawsPath = ModuleName
                        Exit Function
                    End If
                End If
            End If
            Ret = CloseHandle(hProcess)
        Next
        GetActiveJawsPath = ""
    End Function

End Module
