' Shared globals, enumerations and folder helpers, with App_Path anchoring every path.
' EnkriptujTekstove walks each language folder under language defaults and hands it to
' EnkriptujProfil. EnkriptujProfil rewrites every top-level .txt file as a .dat file in the
' matching folder under language settings.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel

Module basFistra
    Public gstrNizSlova As String
    Public gintError As Short
    ''' <summary>
    ''' Read by ObradaZvukom, which plays keyboard sounds only while this is 1.
    ''' </summary>
    Public gintSpelling As Short
    Public garstrSimboli() As String

    Enum simboli
        SynthPunctuation = 1
        MidwordPeriodText = 2
        MidwordApostropheText = 3
        DecimalCharacters = 4
        DecimalPointText = 5
        NumberSeparatorCharacters = 6
        NumericSeparatorText = 7
        NumericNegatorText = 8
        NumericColonText = 9
        SpaceText = 10
        TabText = 11
        BlankText = 12
        PositionText = 13
        SingleItemText = 14
        PluralItemTekst = 15
        LevelText = 16
        RowText = 17
        ColumnText = 18
    End Enum

    Enum TipSlova
        Razmak = 0
        Interpunkcija = 1
        Cifra = 2
        Slovo = 3
        Nula = 4
        Tacka = 5
        dvotacka = 6
        zarez = 7
        crtica = 8
        Nepoznato = 9
        separator = 10
    End Enum

    ''' <summary>
    ''' Apart from neobradjena, the values are distinct powers of two, so several can be combined
    ''' with Or and tested with And.
    ''' </summary>
    Enum TipReci
        neobradjena = 0
        enklitika = 1
        proklitika = 2
        recnikObradio = 4
        bezVokala = 8
        prva = 16
        poslednja = 32
    End Enum


    Declare Function GetKeyboardLayoutList Lib "user32" Alias "GetKeyboardLayoutList" (ByVal nBuff As Integer, ByRef lpList As Integer) As Integer

    ''' <summary>
    ''' The folder of PLSR01.dll, written with "\" as every caller appends "\..." to it.
    ''' </summary>
    Public Function App_Path() As String
        ' GetExecutingAssembly makes the result independent of the current working directory.
        App_Path = Replace(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "/", "\")
    End Function

    Public Sub EnkriptujTekstove()


        Dim cName As ReadOnlyCollection(Of String)

        Dim strEncryptFolder, strTxtProfile, strDecryptFolder, strDirName As String

        strTxtProfile = App_Path() & "\language defaults\languages"

        cName = My.Computer.FileSystem.GetDirectories(strTxtProfile)

        ' Each subfolder name is reused under language settings\languages, so ...\language
        ' defaults\languages\X goes to ...\language settings\languages\X.
        For Each strEncryptFolder In cName

            strDirName = My.Computer.FileSystem.GetName(strEncryptFolder)

            strTxtProfile = App_Path() & "\language defaults\languages\" & strDirName
            strDecryptFolder = App_Path() & "\language settings\languages\" & strDirName

            Call EnkriptujProfil(strTxtProfile, strDecryptFolder)

        Next


        Beep()

    End Sub

    Public Sub EnkriptujProfil(ByRef strFolderIzvor As String, ByRef strFolderDestinacija As String)

        Dim cName As ReadOnlyCollection(Of String)

        Dim strPlainFile, strPlainContent, strEncryptFile, strFileName As String

        ' Only .txt files directly in the folder are taken. Content is read with flag False and
        ' written with flag True, under the same name with .txt replaced by .dat.
        cName = My.Computer.FileSystem.GetFiles(strFolderIzvor, FileIO.SearchOption.SearchTopLevelOnly, "*.txt")

        For Each strPlainFile In cName

            strFileName = My.Computer.FileSystem.GetName(strPlainFile)

            strPlainFile = strFolderIzvor & "\" & strFileName

            'ucitavanje ASCII teksta
            strPlainContent = ProcitajBinarno(strPlainFile, False)

            strEncryptFile = Replace(strFileName, ".txt", ".dat")

            strEncryptFile = strFolderDestinacija & "\" & strEncryptFile

            Call UpisiBinarno(strEncryptFile, strPlainContent, True)


        Next

    End Sub


End Module
