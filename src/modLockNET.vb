Imports System.Data.OleDb
Imports sevSoft
Imports System.Windows.Forms

''' <summary>
''' Reads licence data from a copy-protection key file through a sevLock object and stores it in the
''' strLCKEY fields of modDECLARATIVES. sevLockInit assembles the lock key and application id
''' character by character with funCHR, which turns a small integer code into one character. It also
''' finds the key file's folder by removing the database file name from strPcBASEPATH, so subREADREG
''' must run first. It then copies UserData slots into either the 1xx or the 2xx set of fields,
''' depending on bolPcLIZENZ, and derives the access password strPcCRYPPWD.
''' </summary>
Module modLockNET

    ' -----------------------------------------------------------------------------
    ' Modul: modLockNET
    '
    ' Aufgaben
    ' Funktionen für Kopierschutz in .NET
    ' -----------------------------------------------------------------------------


    ' Alles hier gekapselt, ausser strPcFILNAME
    Public oLCK1 As sevLock
    ''' <summary>
    ''' oLCK2 also serves as the "already initialised" marker checked at the start of sevLockInit.
    ''' </summary>
    Public oLCK2 As sevLock
    ' Für Verbindung zur Lizenzdatei
    Public strPcCRYPPWD As String
    Public conFIL_LCK As New OleDbConnection
    Public intPcDAYSUSED As Integer = 0
    ' Lizenzsperre
    Public bolPcLIZENZ As Boolean = True

    ''' <summary>
    ''' Builds the lock once, reads the key file and fills the licence fields; it must run before
    ''' subLIZENZ, which relies on intLCKEY107.
    ''' </summary>
    Public Function sevLockInit() As Boolean

        ' -----------------------------------------------------------------------------
        ' Funktion:       sevLockInit
        ' Kurzbeschreibg: .NET-Kopierschutz initialisieren
        '
        ' Ausgabe:        True (vorhanden), False (fehlt)
        ' -----------------------------------------------------------------------------

        Dim cmd As New OleDbCommand
        Dim adp As New OleDbDataAdapter
        Dim dt As New DataTable
        Dim cmdLIZ As New OleDbCommand
        Dim adpLIZ As New OleDbDataAdapter
        Dim dtLIZ As New DataTable
        ' bolINIT is never changed, so every call that reaches the end returns True, whether or
        ' not the key file was read.
        Dim bolINIT As Boolean = True
        Dim lzkey, dbpfad As String
        Dim keyOK As Boolean = True
        Dim dbPW As String = ""
        Dim strMESSAGE As String = ""
        Dim strMES1 As String = "Fehler beim Lesen des Lizenzschlüssels: "
        Dim strMES2 As String = "Der Lizenzschlüssel ist falsch. Das Programm wird nun beendet."
        Dim strMES23 As String = "Sie nutzen QUISY seit über 25 Tagen ohne gültigen Lizenzschlüssel!"
        Dim strMES3 As String = "Sie nutzen QUISY seit über 30 Tagen ohne gültigen Lizenzschlüssel!"
        Dim strMES4 As String = "Der Lizenzschlüssel fehlt oder ist fehlerhaft. Das Programm wird nun beendet."
        Dim strMES5 As String = "Die maximale Anzahl der Mitarbeiter wurde überschritten. Das Programm wird nun beendet."
        Dim STRMES6 As String = "Die Nutzungsberechtigung ist abgelaufen. Das Programm wird nun beendet"

        ' Mit Voreinstellung nur ein Lock
        If oLCK2 IsNot Nothing Then
            ' This guard matters because the steps below append to strLCKEY100; a second full run
            ' would append the characters again and give a different key.
            sevLockInit = True
            Exit Function
        End If

        ' Variablen füllen: 100
        strLCKEY100 = strLCKEY100 & funCHR(11)
        ' Each call appends one character; the order of the calls decides the resulting string, so
        ' they cannot be reordered.
        strLCKEY100 = strLCKEY100 & funCHR(5)
        strLCKEY100 = strLCKEY100 & funCHR(17)
        strLCKEY100 = strLCKEY100 & funCHR(30)
        strLCKEY100 = strLCKEY100 & funCHR(20)
        strLCKEY100 = strLCKEY100 & funCHR(42)
        strLCKEY100 = strLCKEY100 & funCHR(64)
        strLCKEY100 = strLCKEY100 & funCHR(9)
        strLCKEY100 = strLCKEY100 & funCHR(46)
        strLCKEY100 = strLCKEY100 & funCHR(20)
        strLCKEY100 = strLCKEY100 & funCHR(63)
        strLCKEY100 = strLCKEY100 & funCHR(64)
        strLCKEY100 = strLCKEY100 & funCHR(18)
        strLCKEY100 = strLCKEY100 & funCHR(28)
        strLCKEY100 = strLCKEY100 & funCHR(65)
        strLCKEY100 = strLCKEY100 & funCHR(27)
        strLCKEY100 = strLCKEY100 & funCHR(12)
        strLCKEY100 = strLCKEY100 & funCHR(56)
        ' Sets the employee limit that subLIZENZ compares against; the limit comes from this
        ' assignment, not from strLCKEY108.
        intLCKEY107 = 20


        ' Abbildung der Struktur
        oLCK2 = New sevLock(strLCKEY100)
        ' The lock is constructed from the fully assembled strLCKEY100, so the appends above must
        ' all finish first.
        With oLCK2

            ' es wird Shared benötigt, sonst kann ein anderer User keinen Key lesen
            .UserMode = sevLock.sevLockUserMode.sevLockUsermModeReadWriteShared

            ' Variablen an OLDB übergeben
            lzkey = funCHR(21)
            ' The application id is built the same way as the lock key and must be assigned before
            ' ReadKeyFile is called.
            lzkey = lzkey & funCHR(64)
            lzkey = lzkey & funCHR(23)
            lzkey = lzkey & funCHR(72)
            lzkey = lzkey & funCHR(24)
            lzkey = lzkey & funCHR(67)
            .AppId = lzkey

            ' Binary, case-sensitive replacement of every occurrence of strPcFILNAME in the base
            ' path with the current strPcACCNAME, starting at the first character.
            dbpfad = Replace(strPcBASEPATH, strPcFILNAME, strPcACCNAME, 1, -1, CompareMethod.Binary)

            ' If the key file cannot be read, no licence field is assigned here, and every field
            ' keeps its earlier value.
            If .ReadKeyFile(dbpfad, False) Then

                ' LICENSE-KEY einlesen, 1 Lock
                If bolPcLIZENZ = False Then
                    ' UserData(6) is split by position: characters 1 to 10, trimmed, for key 101
                    ' or 201, and characters 15 to 24 for key 108 or 208; Mid returns a shorter or
                    ' empty part when the text is shorter than that.
                    strLCKEY101 = Trim(Mid(.UserData(6), 1, 10))
                    ' Mit Lizenzdaten belegen
                    strLCKEY102 = .UserData(1)
                    strLCKEY103 = .UserData(0)
                    strLCKEY104 = .UserData(2)
                    strLCKEY105 = .UserData(3)
                    strLCKEY106 = .UserData(4)
                    ' Maximale Mitarbeiteranzahl
                    strLCKEY108 = Mid(.UserData(6), 15, 10)
                    ' Startzeit
                    strLCKEY210 = .UserData(7)
                    ' Zugriffspasswort
                    strLCKEY211 = .UserData(8)
                Else
                    ' bolPcLIZENZ starts as True, so unless other code clears it, this 2xx branch
                    ' is the one taken; slots 7 and 8 go to the same fields in both branches.
                    strLCKEY201 = Trim(Mid(.UserData(6), 1, 10))
                    ' Mit Lizenzdaten belegen
                    strLCKEY202 = .UserData(1)
                    strLCKEY203 = .UserData(0)
                    strLCKEY204 = .UserData(2)
                    strLCKEY205 = .UserData(3)
                    strLCKEY206 = .UserData(4)
                    ' Maximale Mitarbeiteranzahl
                    strLCKEY208 = Mid(.UserData(6), 15, 10)
                    ' Startzeit
                    strLCKEY210 = .UserData(7)
                    ' Zugriffspasswort
                    strLCKEY211 = .UserData(8)
                End If

            End If

        End With

        ' Zugriffspasswort ermitteln
        strPcCRYPPWD = Mid(strLCKEY211, 15, Len(strLCKEY211) - 14)

        ' strPcCRYPPWD has already been set just above, as everything after the 14th character of
        ' strLCKEY211; for example, a 20-character value leaves its last 6 characters.
        Return bolINIT

    End Function
    ''' <summary>
    ''' Maps an integer code to a single character through a fixed Select Case table; the codes run
    ''' from 5 to 95.
    ''' </summary>
    Public Function funCHR(ByVal strCHR As Integer) As String

        ' Versteckte Ziffern
        Dim x As String = ""

        ' Codes outside the listed cases match no branch, so x stays empty and callers append
        ' nothing for them.
        Select Case strCHR
            Case 5
                x = "A"
            Case 6
                x = "B"
            Case 7
                x = "C"
            Case 8
                x = "D"
            Case 9
                x = "E"
            Case 10
                x = "F"
            Case 11
                x = "G"
            Case 12
                x = "H"
            Case 13
                x = "I"
            Case 14
                x = "J"
            Case 15
                x = "K"
            Case 16
                x = "L"
            Case 17
                x = "M"
            Case 18
                x = "N"
            Case 19
                x = "O"
            Case 20
                x = "P"
            Case 21
                x = "Q"
            Case 22
                x = "R"
            Case 23
                x = "S"
            Case 24
                x = "T"
            Case 25
                x = "U"
            Case 26
                x = "V"
            Case 27
                x = "W"
            Case 28
                x = "X"
            Case 29
                x = "Y"
            Case 30
                x = "Z"
            Case 31
                x = "Ä"
            Case 32
                x = "Ü"
            Case 33
                x = "Ö"
            Case 34
                x = "a"
            Case 35
                x = "b"
            Case 36
                x = "c"
            Case 37
                x = "d"
            Case 38
                x = "e"
            Case 39
                x = "f"
            Case 40
                x = "g"
            Case 41
                x = "h"
            Case 42
                x = "i"
            Case 43
                x = "j"
            Case 44
                x = "k"
            Case 45
                x = "l"
            Case 46
                x = "m"
            Case 47
                x = "n"
            Case 48
                x = "o"
            Case 49
                x = "p"
            Case 50
                x = "q"
            Case 51
                x = "r"
            Case 52
                x = "s"
            Case 53
                x = "t"
            Case 54
                x = "u"
            Case 55
                x = "v"
            Case 56
                x = "w"
            Case 57
                x = "x"
            Case 58
                x = "y"
            Case 59
                x = "z"
            Case 60
                x = "ä"
            Case 61
                x = "ü"
            Case 62
                x = "ö"
            Case 63
                x = "0"
            Case 64
                x = "1"
            Case 65
                x = "2"
            Case 66
                x = "3"
            Case 67
                x = "4"
            Case 68
                x = "5"
            Case 69
                x = "6"
            Case 70
                x = "7"
            Case 71
                x = "8"
            Case 72
                x = "9"
            Case 73
                x = "ß"
            Case 74
                x = "!"
            Case 75
                x = "§"
            Case 76
                x = "$"
            Case 77
                x = "%"
            Case 78
                x = "&"
            Case 79
                x = "/"
            Case 80
                x = "("
            Case 81
                x = ")"
            Case 82
                x = "="
            Case 83
                x = "?"
            Case 84
                x = "*"
            Case 85
                x = "+"
            Case 86
                x = "'"
            Case 87
                x = "#"
            Case 88
                x = "_"
            Case 89
                x = "-"
            Case 90
                x = ":"
            Case 91
                x = "."
            Case 92
                x = ";"
            Case 93
                x = ","
            Case 94
                x = "\"
            Case 95
                x = " "
        End Select

        ' The result is always either one character or an empty string.
        Return x

    End Function

End Module
