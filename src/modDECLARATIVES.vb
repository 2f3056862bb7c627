Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

''' <summary>
''' Holds the program-wide state that the other modules share: the database and message helpers,
''' install paths, licence values, connection-string parts and input-check patterns. subREADREG
''' fills the install paths from the current user's registry. sevLockInit in modLockNET uses those
''' paths to read licence data into the strLCKEY fields. subLIZENZ then checks the licence, trial
''' days and employee count and ends the process when a check fails. TestInternetConn reports the
''' machine's connection state as readable German text, or "NO_INTERNET" when there is no
''' connection.
''' </summary>
Module modDECLARATIVES
    ' Class für Klassen
    ' Allgemeine Variablen
    Public cDB As New Database
    ''' <summary>
    ''' Both helpers are created when the module is first touched and are shared by every caller, so
    ''' any open tables or state inside cDB belong to the whole program.
    ''' </summary>
    Public cMES As New clsMESS
    ' Log-Datei
    Public intPRGCOUNT As Integer = 0
    ''' <summary>
    ''' subLIZENZ sets this to "201" just before it ends the program when the licence table cannot
    ''' be opened.
    ''' </summary>
    Public strBUG As String
    ' Konstanten für Prozeduren
    Private Const INTERNET_CONNECTION_MODEM As Integer = &H1
    ''' <summary>
    ''' Each constant is a separate bit of the flag word that InternetGetConnectedState fills in, so
    ''' several can be set at once and TestInternet checks each with a bitwise And.
    ''' </summary>
    Private Const INTERNET_CONNECTION_LAN As Integer = &H2
    Private Const INTERNET_CONNECTION_PROXY As Integer = &H4
    Private Const INTERNET_CONNECTION_MODEM_BUSY As Integer = &H8
    Private Const INTERNET_CONNECTION_OFFLINE As Integer = &H20
    Private Const INTERNET_CONNECTION_CONFIGURED As Integer = &H40
    Private Const INTERNET_RAS_INSTALLED As Integer = &H10
    ''' <summary>
    ''' The first argument receives the flag word and the second must be 0; a nonzero return means a
    ''' connection exists.
    ''' </summary>
    Private Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpdwFlags As Integer, ByVal dwReserved As Integer) As Integer
    ' Felder für Bedingungen; void-Werte müssen der Anzahl der Felder aus DEFAULT-Datei entsprechen
    Public strPcHLP(50) As String
    ' Felder für Berechtigungen
    Public strPcUSER As String
    ''' <summary>
    ''' Preset so the administrator user name is available before any login or settings code assigns
    ''' it.
    ''' </summary>
    Public strPcADMIN As String = "admin"
    Public strPcERRMES, strPcERRTXT As String
    Public bolCLOSE As Boolean
    ' Sonstige Felder
    Public strPcKRIT, strPcSQL, strPcSQLDRU, strPcSQLPROT, strPcWOHER As String
    Public strPcPERSNR, strPcPERSNAME As String
    Public strPcDRUPARA1 As String = ""
    Public strPcDRUPARA2 As String = ""
    Public strPcDRUPARA3 As String = ""
    Public strPcDBPFAD As String
    Public intPcRSLT, intPcGES, intPcZ, intPcDEV, intPcANF, intPcEND, intPcIVAL As Integer
    ' Für Ganzzahlen
    Public lngPcHWND, lngPcDATUM, lngPcANFDAT, lngPcENDDAT, lngPcWOANF, lngPcWOEND, lngPcMOANF, lngPcMOEND As Long
    Public lngPcZSLFD, lngPcOBJNR As Long
    Public intPcVONUHR, intPcBISUHR As Integer
    ' Für Kurzwerte
    Public strPcLDKURZ, strPcREPNR, strPcMANR, strPcBTRBEZ, strPcSTORT, strPcSTOBEZ As String
    Public strPcSTOBULA, strPcABTL, strPcFTPCHK, strPcFTPUPD, strPcINH As String
    Public bolPcSTART, bolPcYESNO As Boolean
    Public bolPcREPDESIGN As Boolean
    Public bolPc20162 As Boolean
    Public bolPcCHANGED, bolPcNEW, bolPcDEV As Boolean
    Public datPcTAGDAT As Date
    ' Pfadnamen und Datenbankname für REPDESIGNER
    Public strPcBASEPATH, strPcPROGPATH, strPcCONFIL, strPcWIZZARD As String
    ' Variable für Lizenzschlüssel
    Public intRESP As Integer
    ' Array für DataTable
    Public dtROWS() As DataRow
    ' Lizenzdaten
    Public strLCKEY99 As String = "YOUR_LICENSE_SECRET"
    Public strLCKEY100 As String = "YOUR_LOCK_KEY"
    Public strLCKEY101 As String = ""
    Public strLCKEY102 As String = ""
    Public strLCKEY103 As String = ""
    Public strLCKEY104 As String = ""
    Public strLCKEY105 As String = ""
    Public strLCKEY106 As String = ""
    Public strLCKEY108 As String = ""
    Public strLCKEY110 As String = ""
    Public strLCKEY111 As String = ""
    Public strLCKEY199 As String = ""
    Public strLCKEY201 As String = ""
    Public strLCKEY202 As String = ""
    Public strLCKEY203 As String = ""
    Public strLCKEY204 As String = ""
    Public strLCKEY205 As String = ""
    Public strLCKEY206 As String = ""
    Public strLCKEY208 As String = ""
    Public strLCKEY210 As String = ""
    Public strLCKEY211 As String = ""
    Public intLCKEY107, intLCKEY109, intLCKEY207, intLCKEY209 As Integer
    Public bolLCEXPIR As Boolean
    ''' <summary>
    ''' sevLockInit removes this exact name from the base path to get the folder that holds the key
    ''' file, so it must match the file name in the registry path character for character.
    ''' </summary>
    Public strPcFILNAME As String = "QTMFIL10.accdb"
    Public strPcACCNAME As String = ""
    ' Für Name der Datenbank und Datei aud Datenträger
    Public strPcCONFIL1 As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source="
    Public strPcCONFIL2 As String = ";Jet OLEDB:Database Password="
    ' Variable für ABC-Array Verschlüsselung
    Public strABC As String = "stuvwxyzäöü123ABCDEFGHIJKLMZÄÖÜßabcdefghijklmnopqr4567890!§$%&/()=?NOPQRSTUVWXY*+'#_-:.;,\|"
    'Muster für Namensverzeichnis
    Public reNUMGANZ As New Regex("[0123456789" + vbTab + vbLf + vbCr + vbBack + Chr(24) + "]")
    ''' <summary>
    ''' Each pattern is a one-character class and is not anchored, so IsMatch on a longer string is
    ''' true as soon as any single character is in the set; tab, line feed, carriage return,
    ''' backspace and Chr(24) are part of every set.
    ''' </summary>
    Public reNUMDAT As New Regex("[0123456789." + vbTab + vbLf + vbCr + vbBack + Chr(24) + "]")
    Public reNUMDEZ As New Regex("[0123456789," + vbTab + vbLf + vbCr + vbBack + Chr(24) + "]")
    Public reNUMZEIT As New Regex("[0123456789:" + vbTab + vbLf + vbCr + vbBack + Chr(24) + "]")
    ''' <summary>
    ''' Only upper-case letters, umlauts and digits are listed, so a lone lower-case letter does not
    ''' match.
    ''' </summary>
    Public reALPHAGROSS As New Regex("[0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜ" + vbTab + vbLf + vbCr + vbBack + Chr(24) + "]")
    ''' <summary>
    ''' Reads basepath, progpath and wizzard from the current user's registry key into the path
    ''' fields; it must run before sevLockInit, which builds the key-file folder from strPcBASEPATH.
    ''' </summary>
    Sub subREADREG()

        ' ----------------------------------------------------
        ' Prozedur:   subREADREG
        ' Kurzbeschr: Einstellungen aus Registry lesen
        ' ----------------------------------------------------

        ' wenn API-Zugriff versagt, wird individuell eine Fehlermeldung angezeigt
        Dim strMyKEY As String = "Software\BRIVIVEL\QSYTIME"
        Dim regKEY As RegistryKey
        Dim regVALUE, regVALUE1, regVALUE2 As Object

        Try
            ' API-Pfad
            regKEY = Registry.CurrentUser.OpenSubKey(strMyKEY)
            ' With no key at all, only the base and program paths are cleared; strPcWIZZARD keeps
            ' whatever value it held before.
            If regKEY Is Nothing Then
                strPcBASEPATH = ""
                strPcPROGPATH = ""
            Else
                ' Basepath
                regVALUE = regKEY.GetValue("basepath")
                regVALUE1 = regKEY.GetValue("progpath")
                regVALUE2 = regKEY.GetValue("wizzard")
                ' Each value that is missing is set to an empty string, and each value that is
                ' present is converted implicitly from Object to String.
                If regVALUE Is Nothing Then
                    strPcBASEPATH = ""
                Else
                    strPcBASEPATH = regVALUE
                End If
                If regVALUE1 Is Nothing Then
                    strPcPROGPATH = ""
                Else
                    strPcPROGPATH = regVALUE1
                End If
                If regVALUE2 Is Nothing Then
                    strPcWIZZARD = ""
                Else
                    strPcWIZZARD = regVALUE2
                End If
            End If
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the caller carries on with whatever path values
            ' were set before the failure; only the last 50 characters of the stack trace are
            ' included.
            strPcERRMES = "QTMEXC10/Fehler beim Lesen Einstellungen: " & ex.Message _
            & vbCrLf & "Grund: " & Right(ex.StackTrace, 50) _
            & vbCrLf & "Quelle: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the licence checks in a fixed order: expiry, key match or trial days, then employee
    ''' count; every failure shows a message and ends the process with End after Application.Exit,
    ''' so nothing after a failed check runs.
    ''' </summary>
    Public Sub subLIZENZ()

        ' ----------------------------------------------------
        ' Prozedur:   subLIZENZ
        ' Kurzbeschr: Lizenzinformationen einlesen; Steuerung
        ' ----------------------------------------------------


        ' Fehlermeldung
        Const ERRSTR As String = "Fehler beim Lesen des Lizenzschlüssels: "
        Const ERRLCK As String = "Der Lizenzschlüssel ist falsch. Das Programm wird nun beendet."
        Const ERRMES25 As String = "Sie nutzen QUISY seit über 25 Tagen ohne gültigen Lizenzschlüssel!"
        Const ERRMES30 As String = "Sie nutzen QUISY seit über 30 Tagen ohne gültigen Lizenzschlüssel!"
        Const ERRKEY As String = "Der Lizenzschlüssel fehlt oder ist fehlerhaft. Das Programm wird nun beendet."
        Const ERRMITA As String = "Die maximale Anzahl der Mitarbeiter wurde überschritten. Das Programm wird nun beendet."
        Const ERREXPIR As String = "Das Programm kann nicht mehr ausgeführt werden; die Lizenz ist abgelaufen."

        Try

            ' Mandant ermitteln
            If cDB.tLZ_OPEN Then
                ' bolLCEXPIR is checked first, so an expired licence ends the program before the
                ' key or day count is looked at.
                If bolLCEXPIR Then
                    MessageBox.Show(ERREXPIR, "QT EXCHANGE", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Application.Exit()
                    End
                End If
                ' The key comparison runs only when both values are non-empty; with either one
                ' empty, control falls to the trial-day check.
                If strLCKEY199 <> "" And cDB.LicenseKey <> "" Then
                    If strLCKEY199 = cDB.LicenseKey Then
                    Else
                        MessageBox.Show(ERRLCK, "QT EXCHANGE", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Application.Exit()
                        End
                    End If
                Else
                    ' Days below 25 pass silently; 25 to 30 inclusive only warns; above 30 ends
                    ' the program. Example: 27 shows the 25-day warning and continues, 31 exits.
                    Select Case intLCKEY109
                        Case 25 To 30
                            ' The plain MessageBox is only a fallback, shown when showMesForm
                            ' returns False.
                            If cMES.showMesForm(200, 1, "DE") = False Then
                                MessageBox.Show(ERRMES25)
                            End If
                        Case Is > 30
                            If cMES.showMesForm(200, 3, "DE") = False Then
                                MessageBox.Show(ERRKEY)
                            End If
                            Application.Exit()
                            End
                    End Select
                End If
            Else
                ' Reaching this branch means tLZ_OPEN returned False, which is treated like a
                ' missing key and always ends the program.
                strBUG = "201"
                If cMES.showMesForm(200, 3, "DE") = False Then
                    MessageBox.Show(ERRKEY)
                End If
                Application.Exit()
                End
            End If

            ' Anzahl der Mitarbeiter checken
            If cDB.tPN_OPEN = True Then
                ' The table is closed right after the rows are counted, so later code cannot rely
                ' on it being open.
                intPcGES = cDB.PersonTable.Rows.Count
                cDB.tPN_CLOSE()
                ' The limit is exclusive of equality: with intLCKEY107 at 20, which sevLockInit
                ' sets, 20 employees pass and 21 end the program; if sevLockInit has not run, the
                ' limit is 0 and any employee row ends it.
                If intPcGES > intLCKEY107 Then
                    MessageBox.Show(ERRMITA, "Bitte beachten!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Application.Exit()
                    End
                End If
            End If


        Catch
            ' Any runtime error inside the checks also ends the program, after it shows the Err
            ' number and description.
            strPcERRTXT = "Fehler beim Ermitteln Lizenzschlüssel: " & Err.Number & "/" & _
                Err.Description
            MessageBox.Show(strPcERRTXT)
            Application.Exit()
            End
        End Try

    End Sub
    ''' <summary>
    ''' Waits for ms milliseconds by spinning on the clock while it pumps Windows messages; a value
    ''' of zero or less returns at once. Example: 500 loops for about half a second.
    ''' </summary>
    Public Sub subWAIT(ByVal ms As Integer)

        ' ----------------------------------------------
        ' Prozedur:  subWAIT
        ' ----------------------------------------------

        ' Abbruchzeit ergibt sich aus Übergabewert + aktueller Zeit
        Dim cancel As Date = DateTime.Now.AddMilliseconds(ms)

        ' DoEvents keeps the UI repainting, but it also lets clicks and other events run again
        ' during the wait, so handlers can re-enter.
        Do While (cancel > DateTime.Now)
            Application.DoEvents()
        Loop

    End Sub
    ''' <summary>
    ''' Thin public entry point to the private TestInternet, returning its text unchanged.
    ''' </summary>
    Public Function TestInternetConn() As String

        ' ----------------------------------------------
        ' Funktion:  TestInternetConn
        ' Kurzbeschr:  Internetverbindung verfügbar?
        ' Ausgabe:   'NO_INTERNET' oder Verbindungsinfo
        ' ----------------------------------------------

        TestInternetConn = TestInternet()

    End Function
    'TEST_INTERNETVERB
    Private Function TestInternet() As String

        ' -----------------------------------------------------------------------------
        ' Ermittelt die bestehende Internetverbindung
        ' -----------------------------------------------------------------------------

        Dim strMSG As String = ""
        Dim intRC As Int32

        ' Internetverbindung vorhanden ?
        If InternetGetConnectedState(intRC, 0) > 0 Then

            ' Konfiguration
            If (intRC And INTERNET_CONNECTION_CONFIGURED) > 0 Then
                ' The message is built by appending sentences in a fixed order: configuration,
                ' then connection type, then the closing period or proxy phrase, then offline,
                ' busy and RAS notes. Example: flags LAN plus CONFIGURED give the configured
                ' sentence, the network sentence and then a period followed by a line break.
                strMSG = strMSG & "Es ist eine Internetverbindung eingerichtet." & vbCrLf
            End If

            ' Internetverbindung selbst ?
            If (intRC And INTERNET_CONNECTION_LAN) > 0 Then
                ' LAN and modem sentences are not separated, so if both bits are set they run
                ' together into one line.
                strMSG = strMSG & "Die Internetverbindung erfolgt über ein Netzwerk"
            End If

            If (intRC And INTERNET_CONNECTION_MODEM) > 0 Then
                strMSG = strMSG & "Die Internetverbindung erfolgt über ein Modem"
            End If

            ' The proxy phrase or the period is appended on every connected call, even when
            ' neither the LAN bit nor the modem bit was set.
            If (intRC And INTERNET_CONNECTION_PROXY) > 0 Then
                strMSG = strMSG & " mittels eines Proxy-Servers." & vbCrLf
            Else
                strMSG = strMSG & "." & vbCrLf
            End If

            ' BUSY
            If (intRC And INTERNET_CONNECTION_OFFLINE) > 0 Then
                ' This bit is tested separately, so an offline note can follow the connection-type
                ' sentence in the same message.
                strMSG = strMSG & "Es besteht z.Zt. keine Internetverbindung. "
            End If

            If (intRC And INTERNET_CONNECTION_MODEM_BUSY) > 0 Then
                strMSG = strMSG & "Das Modem nutzt z.Zt eine andere Verbindung. "
            End If

            If (intRC And INTERNET_RAS_INSTALLED) > 0 Then
                strMSG = strMSG & "Ein Remote Access Service (RAS) ist installiert. "
            End If

        Else
            ' Callers can tell the no-connection case from the others by comparing with this exact
            ' token, because every other result is free text.
            strMSG = "NO_INTERNET"
        End If

        ' On a connected call with no recognised bits set, the result is just a period and a line
        ' break.
        TestInternet = strMSG

    End Function
End Module
