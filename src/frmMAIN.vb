' Runs a background data exchange between a local Access database and time clocks. On a timer it
' pulls booking (.BUC) and leave-request (.UAN) files from an FTP server, an SFTP server or a
' network folder into an IMPORT folder, books them into the database, and writes per-clock
' personnel, order and leave-request files that are moved to a network folder or uploaded.
' frmMAIN_Load reads CONFIG.XML, sets the interval and runs subAUSFUEHREN once; tmrEXCHANGE_Tick
' then repeats it, stopping both timers while it works, and subAUSFUEHREN restarts them at its
' end. The file EXCAKTIV.TXT in the program folder is a run flag: when it disappears, bolENDE is
' set and Timer1_Tick ends the application. The SFTP routines coordinate with the remote side
' through holen.txt and schreiben.txt marker files, the shared strBUG holds the last step code for
' error messages, and progress is logged through subPROTOKOLL.
Imports System.IO
Imports System.Threading
Imports System.Data
Imports System.Data.OleDb
Imports System.Security
Imports System.Xml
Imports WinSCP

Public Class frmMAIN
    Dim keyname As String = "Software\BRIVIVEL\QSYTIME"
    Dim program As Microsoft.Win32.RegistryKey
    Dim objBASEPATH As Object       '// Datenbank
    Dim objPROGPATH As Object       '// Programmverzeichnis
    Dim objFUNPWD As Object         '// Funktionspasswort
    Dim objINTVAL As Object         '// Intervall (minuten)
    Dim strPASSWORT As String
    Dim strCHR As String
    Dim strCODE As String
    Dim strINH As String
    Dim strMELD As String
    ''' <summary>
    ''' Input of subCODE and output of subCHR; the two lookup routines exchange their values through
    ''' this field and strCHR instead of parameters and return values, so a caller sets one field,
    ''' calls, and reads the other.
    ''' </summary>
    Dim intCODE As Integer
    Dim intZ As Integer
    ''' <summary>
    ''' Bare file name at first; frmMAIN_Load combines it with the program folder before the XML
    ''' reader opens it, so the configuration is found next to the executable rather than in the
    ''' current directory.
    ''' </summary>
    Dim strCONFIG As String = "CONFIG.XML"
    ''' <summary>
    ''' strSPDRIVE to strSPEXTN receive the pieces produced by subSPLITPATH; a call that does not
    ''' reach a branch assigning one of them leaves that field with its previous value.
    ''' </summary>
    Dim strSPDRIVE As String
    Dim strSPPATH As String
    Dim strSPFILE As String
    Dim strSPNAME As String
    Dim strSPEXTN As String
    ''' <summary>
    ''' IMPORT and EXPORT working folders below the program folder; subAUSFUEHREN assigns them at
    ''' the start of each run, and the import, booking and export routines all read them from here.
    ''' </summary>
    Dim strDIRIMP As String
    Dim strDIREXP As String
    ''' <summary>
    ''' Starting value only; frmMAIN_Load points this at PROT_EXCHANGE.TXT in the program folder
    ''' before the first protocol line is written.
    ''' </summary>
    Dim strPROTOKOLL As String = "C:\QT_PROT.TXT"
    Dim strTXT As String
    ''' <summary>
    ''' Shutdown request. It is set by the end button, by the timers and by subAUSFUEHREN when
    ''' EXCAKTIV.TXT is missing; Timer1_Tick is the place that acts on it and exits.
    ''' </summary>
    Dim bolENDE As Boolean = False
    ''' <summary>
    ''' True while frmMAIN_Load runs, so frmMAIN_Resize does not hide the form to the tray during
    ''' startup; Load sets it to False only after the first exchange run has finished.
    ''' </summary>
    Dim bolSTART As Boolean = True
    ''' <summary>
    ''' Full path of EXCAKTIV.TXT, the run flag. Both timer handlers and subAUSFUEHREN test for it;
    ''' deleting the file from outside is the way to make the running program stop.
    ''' </summary>
    Dim strAKTIV As String
    Dim dirWRK As IO.DirectoryInfo
    ''' <summary>
    ''' Plain FTP client; subIMPFTP and subEXPFTP each create a fresh instance with the profile's
    ''' address and credentials and dispose it when they finish.
    ''' </summary>
    Dim WithEvents oFTP As sevSoft.FTPClient
    ''' <summary>
    ''' Listing of the remote QTOUT folder, filled by subIMPFTP and walked file by file for
    ''' downloads.
    ''' </summary>
    Dim dirList As sevSoft.FTPClient.FTPDirectory

    ''' <summary>
    ''' Pulls clock files from the SFTP server's QTOUT folder into the IMPORT folder with a WinSCP
    ''' session, guarded by a marker handshake: it waits while the remote schreiben.txt exists, then
    ''' places holen.txt there while it downloads and removes the files. strFTPSTA is the remote
    ''' base directory and strFTPFPT the SSH host key fingerprint the session must match. Timer1 is
    ''' stopped for the whole transfer and re-enabled on each exit path, including the no-connection
    ''' exit and the Catch.
    ''' </summary>
    Private Sub subIMPSFTP(ByVal strFTPADR As String, ByVal strFTPUSR As String, ByVal strFTPPWD As String, ByVal strFTPFPT As String, ByVal strFTPSTA As String)
        Dim strREMFILE As String
        Dim strFTPLOCFILE As String
        Dim strFTPREMFILD As String
        Dim strFTPREMFILE As String
        Dim strFTPREMFILEL As String
        Dim intSCHLEIFE As Integer

        ' Timer1 is stopped so its shutdown check cannot end the application while the transfer is
        ' in progress.
        Timer1.Enabled = False
        strBUG = "SFTP-100"
        ' Local source for the holen.txt marker upload; it is created with a single dot when
        ' absent so that PutFiles always has a file to send.
        strFTPLOCFILE = System.IO.Path.Combine(strPcPROGPATH, "holen.txt")
        If System.IO.File.Exists(strFTPLOCFILE) = False Then
            System.IO.File.WriteAllText(strFTPLOCFILE, ".")
        End If

        strBUG = "SFTP-101"
        ' Path.Combine joins with a backslash on Windows, so each remote path is rewritten with
        ' forward slashes for SFTP; e.g. a base of /data gives /data\QTOUT, which becomes
        ' /data/QTOUT.
        strFTPREMFILD = System.IO.Path.Combine(strFTPSTA, "QTOUT")
        strFTPREMFILD = Replace(strFTPREMFILD, "\", "/")
        strBUG = "SFTP-102"
        strFTPREMFILE = System.IO.Path.Combine(strFTPREMFILD, "schreiben.txt")
        strFTPREMFILE = Replace(strFTPREMFILE, "\", "/")
        strBUG = "SFTP-103"
        strFTPREMFILEL = System.IO.Path.Combine(strFTPREMFILD, "holen.txt")
        strFTPREMFILEL = Replace(strFTPREMFILEL, "\", "/")

        Try

            strBUG = "SFTP-110"
            ' Password login plus the stored host key fingerprint; Open fails if the server
            ' presents a different key.
            Dim sessionOptions As New WinSCP.SessionOptions
            With sessionOptions
                .Protocol = WinSCP.Protocol.Sftp
                .HostName = strFTPADR
                .UserName = strFTPUSR
                .Password = strFTPPWD
                .SshHostKeyFingerprint = strFTPFPT
            End With

            Using session As New WinSCP.Session
                'Connect

                'hier auf Internet testen.
                If TestInternetConn() = "NO_INTERNET" Then
                    ' On NO_INTERNET from TestInternetConn the user is told, the event logged, and
                    ' Timer1 re-enabled here, because leaving early skips the re-enable after the
                    ' Using block.
                    strTXT = Now & " - ACHTUNG! Keine Verbindung zum FTP-Server! Bitte  S O F O R T  In IT-Abteilung melden!"
                    MessageBox.Show(strTXT)
                    subPROTOKOLL(strTXT)
                    Timer1.Enabled = True
                    Exit Sub
                End If

                ' The session drives WinSCP.exe, which is looked for in the program folder.
                session.ExecutablePath = System.IO.Path.Combine(strPcPROGPATH, "WinSCP.exe")
                session.Open(sessionOptions)

                ' Wait loop for the handshake. While the remote schreiben.txt exists it sleeps 5
                ' seconds and counts; once the counter passes 12 (after 13 waits, about 65
                ' seconds) it proceeds anyway. Setting the counter to 99 after the transfer is
                ' what leaves the loop.
                intSCHLEIFE = 0
                Do Until intSCHLEIFE = 99
                    ' VB's Or evaluates both sides, so FileExists is queried on every pass, even
                    ' after the counter has passed 12.
                    If session.FileExists(strFTPREMFILE) = False Or intSCHLEIFE > 12 Then
                        Dim transferOptions1 As New WinSCP.TransferOptions
                        transferOptions1.TransferMode = WinSCP.TransferMode.Binary
                        Dim putResult1 As WinSCP.TransferOperationResult
                        ' The holen.txt marker goes into QTOUT so the other side can see a
                        ' download in progress; the False argument keeps the local marker file for
                        ' later runs.
                        putResult1 = session.PutFiles(strFTPLOCFILE, strFTPREMFILEL, False, transferOptions1)
                        ' Check throws when the upload failed, sending control to the Catch before
                        ' anything is downloaded or removed.
                        putResult1.Check()


                        strTXT = Now & " - SFTP-Import aus " & strFTPREMFILD & " nach " & strDIRIMP
                        subPROTOKOLL(strTXT)

                        ' Download files 
                        session.GetFiles(strFTPREMFILD, strDIRIMP).Check()
                        ' Pass over the whole IMPORT folder after the download: names not ending
                        ' in BUC, UAN or TXT are deleted locally (EndsWith is case-sensitive), and
                        ' for each file in the folder the remote counterpart is removed from QTOUT
                        ' so it is not fetched again.
                        For Each fileName As String In My.Computer.FileSystem.GetFiles(strDIRIMP)
                            If fileName.EndsWith("BUC") Or fileName.EndsWith("UAN") Or fileName.EndsWith("TXT") Then

                            Else
                                My.Computer.FileSystem.DeleteFile(fileName)
                            End If

                            ' The remote name is the local file name, taken by cutting the IMPORT
                            ' folder prefix and its separating backslash (strDIRIMP.Length + 1)
                            ' off the full path, combined with the QTOUT path.
                            strREMFILE = System.IO.Path.Combine(strFTPREMFILD, System.IO.Path.Combine(strFTPREMFILD, fileName.Substring(strDIRIMP.Length + 1)))
                            strREMFILE = Replace(strREMFILE, "\", "/")
                            session.RemoveFiles(strREMFILE)
                        Next
                        ' Removing the holen.txt marker signals the other side that it may write
                        ' into QTOUT again.
                        session.RemoveFiles(strFTPREMFILEL)
                        intSCHLEIFE = 99
                    Else
                        ' The other side is still writing; wait 5 seconds before testing the
                        ' marker again.
                        Thread.Sleep(5000)
                        intSCHLEIFE = intSCHLEIFE + 1
                    End If

                Loop
                session.Dispose()

            End Using
            lblMESS.Text = "Download abgeschlossen."
            lblMESS.Refresh()
            ' On success Timer1 resumes here; the Catch below does the same on failure, so the
            ' watchdog is not left off.
            Timer1.Enabled = True
        Catch ex As Exception
            ' strBUG names the last stage reached, so the message shows where the transfer failed;
            ' only the last 50 characters of the stack trace are included.
            strMELD = "QTMEXC70 / Fehler beim Import SFTP (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the contents of the EXPORT folder to the SFTP server's QTIN folder with the
    ''' handshake of subIMPSFTP in reverse roles: it waits while the remote holen.txt exists, writes
    ''' schreiben.txt, uploads, removes the marker and then empties the local EXPORT folder. Timer1
    ''' is stopped at the start and is turned back on here only on the no-connection exit; otherwise
    ''' subAUSFUEHREN re-enables it at the end of its run.
    ''' </summary>
    Private Sub subEXPSFTP(ByVal strFTPADR As String, ByVal strFTPUSR As String, ByVal strFTPPWD As String, ByVal strFTPFPT As String, ByVal strFTPSTA As String)


        ' An empty address means the profile has no server; nothing is logged or transferred.
        If strFTPADR = "" Then Exit Sub

        Dim strFTPDIR As String
        Dim strFTPREMFILEL As String
        Dim strFTPREMFILE As String
        Dim strFTPLOCFILE As String

        '// anzeigen, dass SFTP gestartet wird
        subPROTOKOLL("starte SFTP...")

        Try
            strBUG = "FTP-510"
            Timer1.Enabled = False
            ' Local source for the schreiben.txt marker; created with a single dot when absent so
            ' there is always a file to upload.
            strFTPLOCFILE = System.IO.Path.Combine(strPcPROGPATH, "schreiben.txt")

            If System.IO.File.Exists(strFTPLOCFILE) = False Then
                System.IO.File.WriteAllText(strFTPLOCFILE, ".")
            End If

            ' Remote marker path QTIN/schreiben.txt with forward slashes; the holen.txt path
            ' tested in the wait loop is derived from this same string.
            strFTPREMFILEL = System.IO.Path.Combine(strFTPSTA, "QTIN\schreiben.txt")
            strFTPREMFILEL = Replace(strFTPREMFILEL, "\", "/")

            ' Replace swaps every occurrence of the word, e.g. /data/QTIN/schreiben.txt becomes
            ' /data/QTIN/holen.txt; a base path that itself contains that word would be changed as
            ' well.
            strFTPREMFILE = Replace(strFTPREMFILEL, "schreiben", "holen")

            '// Credentials festlegen
            strBUG = "FTP-511"
            subPROTOKOLL("Credentials SFTP-Server...")

            Dim sessionOptions As New WinSCP.SessionOptions

            With sessionOptions
                .Protocol = WinSCP.Protocol.Sftp
                .HostName = strFTPADR
                .UserName = strFTPUSR
                .Password = strFTPPWD
                .SshHostKeyFingerprint = strFTPFPT
            End With
            strBUG = "FTP-580"
            ' Upload target directory for the export files, again with backslashes turned into
            ' forward slashes.
            strFTPDIR = System.IO.Path.Combine(strFTPSTA, "QTIN")
            strFTPDIR = Replace(strFTPDIR, "\", "/")

            subPROTOKOLL("öffne SFTP-Server")
            strBUG = "FTP-581"

            Using session As New WinSCP.Session
                'hier auf Internet testen.
                If TestInternetConn() = "NO_INTERNET" Then
                    ' Same no-connection exit as in subIMPSFTP; Timer1 is re-enabled because the
                    ' rest of the method is skipped.
                    strTXT = Now & " - ACHTUNG! Keine Verbindung zum FTP-Server! Bitte  S O F O R T  In IT-Abteilung melden!"
                    MessageBox.Show(strTXT)
                    subPROTOKOLL(strTXT)
                    Timer1.Enabled = True
                    Exit Sub
                End If

                '// SFTP-Verbindung aufbauen
                subPROTOKOLL("SFTP-Server connect...")
                strBUG = "FTP-582"
                session.Open(sessionOptions)

                Dim intSCHLEIFE As Integer = 0

                ' Same wait scheme as subIMPSFTP: while the remote holen.txt exists it waits 5
                ' seconds up to 13 times, then goes on regardless.
                Do Until intSCHLEIFE = 99
                    If session.FileExists(strFTPREMFILE) = False Or intSCHLEIFE > 12 Then

                        '// Schreiben der Datei
                        subPROTOKOLL("SFTP-Server upload...")

                        strBUG = "FTP-583"
                        Dim TransferOptions1 As New WinSCP.TransferOptions
                        TransferOptions1.TransferMode = WinSCP.TransferMode.Binary
                        ' Overwrite lets a file with the same name replace one already on the
                        ' server instead of failing.
                        TransferOptions1.OverwriteMode = WinSCP.OverwriteMode.Overwrite

                        Dim putResult1 As WinSCP.TransferOperationResult
                        strBUG = "FTP-584"
                        ' Marker upload first, so the other side sees a write in progress before
                        ' the data files arrive.
                        putResult1 = session.PutFiles(strFTPLOCFILE, strFTPREMFILEL, False, TransferOptions1)

                        strBUG = "FTP-585"
                        ' Uploads the files of the EXPORT folder into QTIN. putResult1 is
                        ' reassigned here before Check, so the Check below reports on this folder
                        ' upload.
                        putResult1 = session.PutFiles(strDIREXP, strFTPDIR, False, TransferOptions1)

                        putResult1.Check()

                        strBUG = "FTP-586"
                        ' Removing schreiben.txt tells the other side the upload is complete; the
                        ' counter is then set to leave the loop.
                        session.RemoveFiles(strFTPREMFILEL)
                        intSCHLEIFE = 99

                        subPROTOKOLL("lösche Inhalt: " & strDIREXP)
                        ' Local export files are deleted only after the upload passed Check, so
                        ' they are not sent again next run; an exception above jumps to the Catch
                        ' and leaves them in EXPORT for a later attempt.
                        Dim Foundfiles As String() = Directory.GetFiles(strDIREXP)
                        For Each foundfile As String In Foundfiles
                            System.IO.File.Delete(foundfile)
                            subPROTOKOLL("gelöscht nach upload: " & foundfile)
                        Next

                    Else
                        Thread.Sleep(5000)
                        intSCHLEIFE = intSCHLEIFE + 1
                    End If

                Loop

                strBUG = "FTP-587"
                subPROTOKOLL("schließe SFTP-Server")
                session.Dispose()
            End Using
            strBUG = "FTP-588"
            lblMESS.Text = "Verbindung zum SFTP-Server ist geschlossen."
            lblMESS.Refresh()
            subPROTOKOLL("Verbindung zum SFTP-Server geschlossen")

        Catch ex As Exception
            ' Logged and shown with the last step code; Timer1 stays off, and subAUSFUEHREN turns
            ' it back on when its run completes.
            strMELD = "QUISY time / Fehler Export SFTP (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
        End Try

    End Sub

    ''' <summary>
    ''' Startup: builds shared values, resolves the program folder, reads CONFIG.XML for the
    ''' database folder and the interval, checks the lock, resets the protocol, writes the run flag
    ''' and runs the first exchange at once. Errors are shown in a message box; the form then stays
    ''' open.
    ''' </summary>
    Private Sub frmMAIN_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim xmlConfig As XmlReader
        Dim strTBASE As String

        Try
            ' strPcACCNAME is assembled character by character from numeric codes through funCHR;
            ' it is not used in this form.
            strPcACCNAME = funCHR(36)
            strPcACCNAME = strPcACCNAME & funCHR(46)
            strPcACCNAME = strPcACCNAME & funCHR(45)
            strPcACCNAME = strPcACCNAME & funCHR(45)
            strPcACCNAME = strPcACCNAME & funCHR(64)
            strPcACCNAME = strPcACCNAME & funCHR(72)
            strPcACCNAME = strPcACCNAME & funCHR(44)
            strPcACCNAME = strPcACCNAME & funCHR(52)
            strPcACCNAME = strPcACCNAME & funCHR(91)
            strPcACCNAME = strPcACCNAME & funCHR(37)
            strPcACCNAME = strPcACCNAME & funCHR(45)
            strPcACCNAME = strPcACCNAME & funCHR(45)

            lngPcOBJNR = 30100

            '// Programmversion übernehmen
            lbl99.Text = My.Application.Info.Version.ToString

            ' Program folder used for the configuration, marker files, IMPORT and EXPORT folders,
            ' the protocol and the helper executables.
            strPcPROGPATH = Application.StartupPath

            ' A start from a path whose first 10 characters are C:\ENTWICK (compared
            ' case-insensitively) switches to the installed program folder, so configuration,
            ' database and helper files resolve there.
            If (UCase(Microsoft.VisualBasic.Left(strPcPROGPATH, 10)) = "C:\ENTWICK") Then
                System.IO.Directory.SetCurrentDirectory("C:\Program Files (x86)\BRIVIVEL\QUISYTIME")
                strPcPROGPATH = My.Computer.FileSystem.CurrentDirectory
            End If

            strCONFIG = Path.Combine(strPcPROGPATH, strCONFIG)

            ' DTDs are ignored. The reader walks every node and inspects only element attributes,
            ' so the Datenbank and Interval attributes are found on whichever element carries
            ' them.
            xmlConfig = New XmlTextReader(strCONFIG) With {.DtdProcessing = DtdProcessing.Ignore}
            With xmlConfig
                Do While (.Read())
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            If .AttributeCount > 0 Then
                                Do While .MoveToNextAttribute
                                    If .Name = "Datenbank" Then
                                        ' Datenbank holds a folder; the database file name is
                                        ' appended. If the attribute occurs more than once, the
                                        ' last occurrence wins.
                                        strPcBASEPATH = Path.Combine(.Value, "QTMFIL10.accdb")        'qtmFIL10
                                    End If
                                    If .Name = "Interval" Then
                                        ' Interval is in minutes and converted implicitly from the
                                        ' attribute text; a non-numeric value throws and ends
                                        ' startup in the Catch before any exchange has run.
                                        intPcIVAL = .Value
                                    End If
                                Loop

                            End If
                    End Select
                Loop
                .Close()
            End With

            ' When sevLockInit returns False or no Datenbank attribute supplied a path, the
            ' application exits without logging or running an exchange.
            If sevLockInit() = False Or strPcBASEPATH = "" Then
                Application.Exit()
                Exit Sub
            End If

            '// Datei für Anzeige aktiv-Status löschen
            strPROTOKOLL = Path.Combine(strPcPROGPATH, "PROT_EXCHANGE.TXT")
            ' The protocol file is recreated on each start; from here on subPROTOKOLL writes to
            ' PROT_EXCHANGE.TXT in the program folder.
            If System.IO.File.Exists(strPROTOKOLL) Then
                System.IO.File.Delete(strPROTOKOLL)
            End If

            ' The logged interval is in milliseconds, e.g. an Interval of 5 minutes is written as
            ' 300000.
            subPROTOKOLL("Rev. " & My.Application.Info.Version.ToString & " - Start QTMEXC10; Interval: " & CStr(intPcIVAL * 60000))
            subPROTOKOLL("Datenbank: " & strPcBASEPATH)

            ' Timer intervals are milliseconds, hence minutes times 60000.
            tmrEXCHANGE.Interval = intPcIVAL * 60000        '//Interval

            ' EXCAKTIV.TXT is the run flag: it is created with the start time, or the time is
            ' appended if the file already exists. Its later absence makes the timers stop the
            ' program.
            strAKTIV = System.IO.Path.Combine(strPcPROGPATH, "EXCAKTIV.TXT")
            If System.IO.File.Exists(strAKTIV) = False Then
                System.IO.File.WriteAllText(strAKTIV, Now.ToString)
            Else
                System.IO.File.AppendAllText(strAKTIV, Now.ToString)
            End If

            ' Access keeps a .laccdb lock file next to an open database. When none exists, the
            ' database is not in use elsewhere and funCREFLD is called for column MOBERUF of
            ' tblMonatsabschluss; its result is kept in bolPcYESNO.
            strTBASE = Replace(strPcBASEPATH, ".accdb", ".laccdb")
            If System.IO.File.Exists(strTBASE) = False Then
                bolPcYESNO = cDB.funCREFLD(1, "tblMonatsabschluss", "MOBERUF", 4, 0)
            End If


            ' The first exchange runs right away instead of after one interval; it also starts the
            ' timers when it finishes.
            subAUSFUEHREN()

            ' Shows the clock time of the next scheduled run, e.g. at 10:00:00 with an interval of
            ' 5 minutes the field reads 10:05:00.
            txtINTVAL.Text = Format(DateAdd(DateInterval.Minute, intPcIVAL, Now), "HH:mm:ss")
            ' Only from this point does minimizing hide the form to the tray.
            bolSTART = False
        Catch ex As Exception
            strMELD = "QUISY Time / Fehler beim Starten: " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
        End Try

    End Sub
    ''' <summary>
    ''' Looks up the character for the number in intCODE and leaves it in strCHR. Codes 13 to 99 run
    ''' through upper-case letters, upper-case umlauts, digits, punctuation and lower-case a to u;
    ''' codes 1 to 9 continue with v to z, the lower-case umlauts and ß. Any other value, such as 10
    ''' to 12, 0, negatives or numbers above 99, matches no case and leaves strCHR as it was, so
    ''' stale output survives an unknown code.
    ''' </summary>
    Private Sub subCODE()
        Select Case intCODE
            Case Is = 13
                strCHR = "A"
            Case Is = 14
                strCHR = "B"
            Case Is = 15
                strCHR = "C"
            Case Is = 16
                strCHR = "D"
            Case Is = 17
                strCHR = "E"
            Case Is = 18
                strCHR = "F"
            Case Is = 19
                strCHR = "G"
            Case Is = 20
                strCHR = "H"
            Case Is = 21
                strCHR = "I"
            Case Is = 22
                strCHR = "J"
            Case Is = 23
                strCHR = "K"
            Case Is = 24
                strCHR = "L"
            Case Is = 25
                strCHR = "M"
            Case Is = 26
                strCHR = "N"
            Case Is = 27
                strCHR = "O"
            Case Is = 28
                strCHR = "P"
            Case Is = 29
                strCHR = "Q"
            Case Is = 30
                strCHR = "R"
            Case Is = 31
                strCHR = "S"
            Case Is = 32
                strCHR = "T"
            Case Is = 33
                strCHR = "U"
            Case Is = 34
                strCHR = "V"
            Case Is = 35
                strCHR = "W"
            Case Is = 36
                strCHR = "X"
            Case Is = 37
                strCHR = "Y"
            Case Is = 38
                strCHR = "Z"
            Case Is = 39
                strCHR = "Ä"
            Case Is = 40
                strCHR = "Ö"
            Case Is = 41
                strCHR = "Ü"
            Case Is = 42
                strCHR = "0"
            Case Is = 43
                strCHR = "1"
            Case Is = 44
                strCHR = "2"
            Case Is = 45
                strCHR = "3"
            Case Is = 46
                strCHR = "4"
            Case Is = 47
                strCHR = "5"
            Case Is = 48
                strCHR = "6"
            Case Is = 49
                strCHR = "7"
            Case Is = 50
                strCHR = "8"
            Case Is = 51
                strCHR = "9"
            Case Is = 52
                strCHR = "!"
            Case Is = 53
                ' Four quote marks in VB form a string holding one double-quote character.
                strCHR = """"
            Case Is = 54
                strCHR = "§"
            Case Is = 55
                strCHR = "$"
            Case Is = 56
                strCHR = "%"
            Case Is = 57
                strCHR = "&"
            Case Is = 58
                strCHR = "/"
            Case Is = 59
                strCHR = "("
            Case Is = 60
                strCHR = ")"
            Case Is = 61
                strCHR = "="
            Case Is = 62
                strCHR = "?"
            Case Is = 63
                ' A single backslash; VB string literals have no escape sequences.
                strCHR = "\"
            Case Is = 64
                strCHR = "{"
            Case Is = 65
                strCHR = "["
            Case Is = 66
                strCHR = "]"
            Case Is = 67
                strCHR = "}"
            Case Is = 68
                strCHR = "*"
            Case Is = 69
                strCHR = "+"
            Case Is = 70
                strCHR = "~"
            Case Is = 71
                strCHR = "'"
            Case Is = 72
                strCHR = "#"
            Case Is = 73
                strCHR = ";"
            Case Is = 74
                strCHR = ":"
            Case Is = 75
                strCHR = "_"
            Case Is = 76
                strCHR = ","
            Case Is = 77
                strCHR = "."
            Case Is = 78
                strCHR = "-"
            Case Is = 79
                strCHR = "a"
            Case Is = 80
                strCHR = "b"
            Case Is = 81
                strCHR = "c"
            Case Is = 82
                strCHR = "d"
            Case Is = 83
                strCHR = "e"
            Case Is = 84
                strCHR = "f"
            Case Is = 85
                strCHR = "g"
            Case Is = 86
                strCHR = "h"
            Case Is = 87
                strCHR = "i"
            Case Is = 88
                strCHR = "j"
            Case Is = 89
                strCHR = "k"
            Case Is = 90
                strCHR = "l"
            Case Is = 91
                strCHR = "m"
            Case Is = 92
                strCHR = "n"
            Case Is = 93
                strCHR = "o"
            Case Is = 94
                strCHR = "p"
            Case Is = 95
                strCHR = "q"
            Case Is = 96
                strCHR = "r"
            Case Is = 97
                strCHR = "s"
            Case Is = 98
                strCHR = "t"
            Case Is = 99
                strCHR = "u"
            Case Is = 1
                strCHR = "v"
            Case Is = 2
                strCHR = "w"
            Case Is = 3
                strCHR = "x"
            Case Is = 4
                strCHR = "y"
            Case Is = 5
                strCHR = "z"
            Case Is = 6
                strCHR = "ä"
            Case Is = 7
                strCHR = "ö"
            Case Is = 8
                strCHR = "ü"
            Case Is = 9
                strCHR = "ß"
        End Select
    End Sub
    ''' <summary>
    ''' Inverse of subCODE: sets intCODE from the one character in strCODECHR, e.g. A gives 13 and v
    ''' gives 1, and subCODE maps those numbers back. Select Case on strings follows Option Compare,
    ''' which is binary by default, so a and A get different codes. A character outside the table
    ''' leaves intCODE unchanged.
    ''' </summary>
    Private Sub subCHR(ByVal strCODECHR As String)
        Select Case strCODECHR
            Case Is = "A"
                intCODE = 13
            Case Is = "B"
                intCODE = 14
            Case Is = "C"
                intCODE = 15
            Case Is = "D"
                intCODE = 16
            Case Is = "E"
                intCODE = 17
            Case Is = "F"
                intCODE = 18
            Case Is = "G"
                intCODE = 19
            Case Is = "H"
                intCODE = 20
            Case Is = "I"
                intCODE = 21
            Case Is = "J"
                intCODE = 22
            Case Is = "K"
                intCODE = 23
            Case Is = "L"
                intCODE = 24
            Case Is = "M"
                intCODE = 25
            Case Is = "N"
                intCODE = 26
            Case Is = "O"
                intCODE = 27
            Case Is = "P"
                intCODE = 28
            Case Is = "Q"
                intCODE = 29
            Case Is = "R"
                intCODE = 30
            Case Is = "S"
                intCODE = 31
            Case Is = "T"
                intCODE = 32
            Case Is = "U"
                intCODE = 33
            Case Is = "V"
                intCODE = 34
            Case Is = "W"
                intCODE = 35
            Case Is = "X"
                intCODE = 36
            Case Is = "Y"
                intCODE = 37
            Case Is = "Z"
                intCODE = 38
            Case Is = "Ä"
                intCODE = 39
            Case Is = "Ö"
                intCODE = 40
            Case Is = "Ü"
                intCODE = 41
            Case Is = "0"
                intCODE = 42
            Case Is = "1"
                intCODE = 43
            Case Is = "2"
                intCODE = 44
            Case Is = "3"
                intCODE = 45
            Case Is = "4"
                intCODE = 46
            Case Is = "5"
                intCODE = 47
            Case Is = "6"
                intCODE = 48
            Case Is = "7"
                intCODE = 49
            Case Is = "8"
                intCODE = 50
            Case Is = "9"
                intCODE = 51
            Case Is = "!"
                intCODE = 52
            Case Is = """"
                intCODE = 53
            Case Is = "§"
                intCODE = 54
            Case Is = "$"
                intCODE = 55
            Case Is = "%"
                intCODE = 56
            Case Is = "&"
                intCODE = 57
            Case Is = "/"
                intCODE = 58
            Case Is = "("
                intCODE = 59
            Case Is = ")"
                intCODE = 60
            Case Is = "="
                intCODE = 61
            Case Is = "?"
                intCODE = 62
            ' Matches a single backslash; VB string literals have no escape sequences.
            Case Is = "\"
                intCODE = 63
            Case Is = "{"
                intCODE = 64
            Case Is = "["
                intCODE = 65
            Case Is = "]"
                intCODE = 66
            Case Is = "}"
                intCODE = 67
            Case Is = "*"
                intCODE = 68
            Case Is = "+"
                intCODE = 69
            Case Is = "~"
                intCODE = 70
            Case Is = "'"
                intCODE = 71
            Case Is = "#"
                intCODE = 72
            Case Is = ";"
                intCODE = 73
            Case Is = ":"
                intCODE = 74
            Case Is = "_"
                intCODE = 75
            Case Is = ","
                intCODE = 76
            Case Is = "."
                intCODE = 77
            Case Is = "-"
                intCODE = 78
            Case Is = "a"
                intCODE = 79
            Case Is = "b"
                intCODE = 80
            Case Is = "c"
                intCODE = 81
            Case Is = "d"
                intCODE = 82
            Case Is = "e"
                intCODE = 83
            Case Is = "f"
                intCODE = 84
            Case Is = "g"
                intCODE = 85
            Case Is = "h"
                intCODE = 86
            Case Is = "i"
                intCODE = 87
            Case Is = "j"
                intCODE = 88
            Case Is = "k"
                intCODE = 89
            Case Is = "l"
                intCODE = 90
            Case Is = "m"
                intCODE = 91
            Case Is = "n"
                intCODE = 92
            Case Is = "o"
                intCODE = 93
            Case Is = "p"
                intCODE = 94
            Case Is = "q"
                intCODE = 95
            Case Is = "r"
                intCODE = 96
            Case Is = "s"
                intCODE = 97
            Case Is = "t"
                intCODE = 98
            Case Is = "u"
                intCODE = 99
            Case Is = "v"
                intCODE = 1
            Case Is = "w"
                intCODE = 2
            Case Is = "x"
                intCODE = 3
            Case Is = "y"
                intCODE = 4
            Case Is = "z"
                intCODE = 5
            Case Is = "ä"
                intCODE = 6
            Case Is = "ö"
                intCODE = 7
            Case Is = "ü"
                intCODE = 8
            Case Is = "ß"
                intCODE = 9
        End Select
    End Sub

    ''' <summary>
    ''' Watchdog for the run flag and the shutdown request; it also shows the current time. Tick
    ''' frequency is set outside this code.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        txtAKT.Text = Format(Now, "HH:mm:ss")
        ' The flag file is checked only on ticks whose seconds end in 0 or 5, e.g. at 10:15:20 and
        ' 10:15:25 but not at 10:15:21, which keeps file-system access low.
        If txtAKT.Text.EndsWith("0") Or txtAKT.Text.EndsWith("5") Then
            If System.IO.File.Exists(strAKTIV) = False Then
                subPROTOKOLL("Datei <aktiv> fehlt; beenden")
                bolENDE = True
            End If
        End If

        ' bolENDE may come from the end button, from the check above, from tmrEXCHANGE_Tick or
        ' from subAUSFUEHREN. The flag file is removed before exiting, and frmMAIN_Load writes it
        ' again on the next start.
        If bolENDE = True Then
            If System.IO.File.Exists(strAKTIV) = True Then
                subPROTOKOLL("Datei <aktiv> wird gelöscht")
                System.IO.File.Delete(strAKTIV)
            End If
            subPROTOKOLL("Programm beenden")
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Starts each scheduled exchange run. It counts runs, stops both timers for the run's
    ''' duration, ends the program when the flag file is missing, and after enough runs hands over
    ''' to a restart helper.
    ''' </summary>
    Private Sub tmrEXCHANGE_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrEXCHANGE.Tick
        Dim strNEUSTART As String
        Dim pID As System.Diagnostics.Process

        ' intPRGCOUNT counts exchange ticks since start and drives the restart below.
        intPRGCOUNT = intPRGCOUNT + 1
        ' Both timers stop so a long run cannot be re-entered and Timer1 cannot exit the
        ' application mid-run; subAUSFUEHREN turns them back on when it completes.
        tmrEXCHANGE.Enabled = False
        Timer1.Enabled = False

        subPROTOKOLL("tmrEXCHANGE ausgelöst. Zähler: " & intPRGCOUNT)

        ' With the flag file gone no exchange runs; Timer1 is restarted so its next tick sees
        ' bolENDE and performs the shutdown.
        If System.IO.File.Exists(strAKTIV) = False Then
            subPROTOKOLL("Datei <aktiv> fehlt; Programm beenden")
            bolENDE = True
            Timer1.Enabled = True
        Else

            ' From the 61st tick on, QSTXST10.EXE from the program folder is started and this
            ' instance asked to exit; e.g. with a 5-minute interval that is about 305 minutes
            ' after the first scheduled tick.
            If intPRGCOUNT > 60 Then
                subPROTOKOLL("Neustart ausgelöst")
                strNEUSTART = System.IO.Path.Combine(strPcPROGPATH, "QSTXST10.EXE")
                pID = New System.Diagnostics.Process
                pID.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
                pID.StartInfo.FileName = strNEUSTART
                pID.Start()
                Application.Exit()
            End If
            subAUSFUEHREN()
        End If
    End Sub
    ''' <summary>
    ''' Appends one timestamped line to the protocol file at strPROTOKOLL. German umlauts and ß are
    ''' spelled out first (ü becomes ue, Ä becomes Ae, ß becomes ss). File errors are not caught
    ''' here, so they surface in the caller's Try block.
    ''' </summary>
    Private Sub subPROTOKOLL(ByVal strPROT As String)

        strPROT = Replace(strPROT, "ü", "ue")
        strPROT = Replace(strPROT, "ä", "ae")
        strPROT = Replace(strPROT, "ö", "oe")
        strPROT = Replace(strPROT, "Ü", "Ue")
        strPROT = Replace(strPROT, "Ä", "Ae")
        strPROT = Replace(strPROT, "Ö", "Oe")
        strPROT = Replace(strPROT, "ß", "ss")

        ' Now is turned into text with the current culture's date and time format; the line ends
        ' with the platform newline.
        strPROT = Now & ": " & strPROT & Environment.NewLine

        If System.IO.File.Exists(strPROTOKOLL) = False Then
            System.IO.File.WriteAllText(strPROTOKOLL, strPROT)
        Else
            System.IO.File.AppendAllText(strPROTOKOLL, strPROT)
        End If

    End Sub
    ''' <summary>
    ''' Splits a Windows path into folder, file, name and extension fields at the last backslash and
    ''' then at the last dot of the file part. A path without a backslash is taken as a bare folder.
    ''' Example: C:\IMP\A_B.BUC has its last backslash at position 7, so strSPPATH is C:\IMP and
    ''' strSPFILE is A_B.BUC; the dot at position 4 of that gives strSPNAME A_B and strSPEXTN BUC.
    ''' </summary>
    Public Sub subSPLITPATH(ByVal FullPath As String)
        Dim intPOS As Integer
        ' InStrRev is 1-based and returns 0 when the character is absent, which selects the Else
        ' branch.
        intPOS = InStrRev(FullPath, "\")
        If intPOS > 0 Then
            If Microsoft.VisualBasic.Left(FullPath, 2) = "\\" Then  ' if it's UNC path
                ' Position 2 means the only backslashes are the leading pair, e.g. \\srv; the
                ' whole string goes into strSPDRIVE, and strSPNAME and strSPEXTN keep their
                ' previous values.
                If intPOS = 2 Then   ' and only server name with slashes (ex. \\server\ )
                    strSPDRIVE = FullPath
                    strSPPATH = ""
                    strSPFILE = ""
                    Exit Sub
                End If
            End If
            strSPPATH = Microsoft.VisualBasic.Left(FullPath, intPOS - 1)
            strSPFILE = Microsoft.VisualBasic.Mid(FullPath, intPOS + 1)
            intPOS = InStrRev(strSPFILE, ".")
            ' A file part without a dot gets its full text as name and an empty extension.
            If intPOS > 0 Then
                strSPNAME = Microsoft.VisualBasic.Left(strSPFILE, intPOS - 1)
                strSPEXTN = Microsoft.VisualBasic.Mid(strSPFILE, intPOS + 1)
            Else
                strSPNAME = strSPFILE
                strSPEXTN = ""
            End If
        Else
            ' No backslash at all: the whole input is treated as the folder and the file fields
            ' are cleared.
            strSPPATH = FullPath
            strSPFILE = ""
            strSPNAME = ""
            strSPEXTN = ""
        End If
    End Sub
    ''' <summary>
    ''' One complete exchange run. It ensures the IMPORT and EXPORT folders exist, fills empty
    ''' transfer dates, and then for each profile row imports clock files from server and network
    ''' folder, books them via subBUCHEN and writes three export files per clock: personnel (.ADR),
    ''' orders (.AUF) and leave requests (.UAS). Each export query is sorted by clock number, and a
    ''' clock's file is finished and delivered when the next clock's rows begin. The timers are
    ''' restarted at the end; an exception is logged and closes the application.
    ''' </summary>
    Private Sub subAUSFUEHREN()
        Dim intPNTRANS As Integer
        Dim intAUTRANS As Integer
        Dim strFILUSTMP As String = ""
        Dim strFILNADTMP As String = ""
        Dim strFILAUFTMP As String = ""
        Dim strFILADR As String = ""
        Dim strFILADL As String
        Dim intZAHL As Integer = 0
        Dim strDIR As String = ""

        Try

            '// Defaultverzeichnis für den Import
            strDIRIMP = System.IO.Path.Combine(strPcPROGPATH, "IMPORT")

            '// prüfen, ob Verzeichnis existiert; wenn nicht, dann eins anlegen
            subPROTOKOLL("prüfe Importordner " & strDIRIMP)
            ' Both working folders are created on demand, so a fresh installation needs no setup
            ' for them.
            dirWRK = New IO.DirectoryInfo(strDIRIMP)
            If dirWRK.Exists = False Then
                dirWRK.Create()
            End If

            '// Defaultverzeichnis für den Export ermitteln
            strDIREXP = System.IO.Path.Combine(strPcPROGPATH, "EXPORT")

            '// prüfen, ob Verzeichnis existiert; wenn nicht, dann eins anlegen
            subPROTOKOLL("prüfe Exportordner " & strDIREXP)
            dirWRK = New IO.DirectoryInfo(strDIREXP)
            If dirWRK.Exists = False Then
                dirWRK.Create()
            End If

            ' Transferdatum - vor dem Start prüfen
            '//------------------------------------
            subPROTOKOLL("prüfe Transferdatum")
            ' If the database cannot be opened, profile processing is skipped, but the connection
            ' cleanup and the timer restart below still run.
            If cDB.DB_OPEN = True Then
                '// Transferdatum in Personal auf 01.01.2000 setzen, wenn leer
                strPcSQL = "UPDATE tblPersonal SET tblPersonal.PNTRANSDAT = #1/1/2000# WHERE (((tblPersonal.PNTRANSDAT) Is Null));"
                ' Rows without a transfer date receive a fixed default date. The shared
                ' FileConnection is opened just for this command and closed again right after, a
                ' pattern used for each command in this form.
                Using cmdPN As New OleDbCommand(strPcSQL, cDB.FileConnection)
                    cDB.FileConnection.Open()       '//Datenbank öffnen
                    cmdPN.ExecuteNonQuery()
                    cDB.FileConnection.Close()      '//Datenbank schließen
                End Using
                '// Transferdatum in Aufträge auf 01.01.2000 setzen, wenn leer
                strPcSQL = "UPDATE tblAuftrag SET tblAuftrag.AUTRANSDAT = #1/1/2000# WHERE (((tblAuftrag.AUTRANSDAT) Is Null));"
                ' Same fill for the orders table, so both tables have a transfer date in every row
                ' before the exchange continues.
                Using cmdPN As New OleDbCommand(strPcSQL, cDB.FileConnection)
                    cDB.FileConnection.Open()       '//Datenbank öffnen
                    cmdPN.ExecuteNonQuery()
                    cDB.FileConnection.Close()      '//Datenbank schließen
                End Using

                ' datei EXCAKTIV auf Existenz prüfen; wenn nicht vorhanden, dann abbruch
                '//------------------------------------------------------------------
                If System.IO.File.Exists(strAKTIV) = False Then
                    ' Flag file missing: leave before touching any profile. tmrEXCHANGE stays off
                    ' and Timer1 is restarted so its next tick ends the program.
                    bolENDE = True
                    Timer1.Enabled = True
                    subPROTOKOLL("EXCAKTIV fehlt, Programm beenden")
                    Exit Sub
                End If

                ' // Typ  P F  einlesen
                '//--------------------------------------------------------------
                strBUG = "AUS-101"
                subPROTOKOLL("prüfe Typ Datenaustausch")
                ' Profile rows are handled one after another: import, booking, then export, each
                ' for that profile's mandant and location.
                If cDB.tPF_OPEN = True Then
                    strBUG = "AUS-102"
                    For Each row As DataRow In cDB.ProfileTable.Rows
                        ' ProfileRow together with the globals strPcMANR and strPcSTORT selects
                        ' the current profile for the cDB lookups and queries that follow.
                        cDB.ProfileRow = row
                        strBUG = "AUS-103"
                        '// Typ P F mit eingeben
                        strPcMANR = cDB.ProfileRow("PFMANR")
                        strPcSTORT = cDB.ProfileRow("PFSTORT")
                        ' Null PFPNTRANS or PFAUTRANS count as 0.
                        If cDB.ProfileRow("PFPNTRANS") IsNot System.DBNull.Value Then
                            intPNTRANS = cDB.ProfileRow("PFPNTRANS")
                        Else
                            intPNTRANS = 0
                        End If
                        If cDB.ProfileRow("PFAUTRANS") IsNot System.DBNull.Value Then
                            intAUTRANS = cDB.ProfileRow("PFAUTRANS")
                        Else
                            intAUTRANS = 0
                        End If
                        ' strDIR is set only when the profile has an export path; otherwise it
                        ' keeps the value from the previous profile, or the empty start value for
                        ' the first one.
                        If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                            strDIR = cDB.ProfileRow("PFEXPATH").ToString
                        End If

                        strBUG = "AUS-104"
                        subPROTOKOLL("hole Buchungsdaten...")
                        ' A server import needs both address and user. PFSFTP chooses SFTP (which
                        ' also passes the host key fingerprint) or plain FTP, and both branches
                        ' additionally require the two values to be non-empty. VB's And evaluates
                        ' both sides, so both columns are read even if the first is null.
                        If cDB.ProfileRow("PFFTPADR") IsNot System.DBNull.Value And cDB.ProfileRow("PFFTPUSR") IsNot System.DBNull.Value Then
                            If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                If Len(cDB.ProfileRow("PFFTPADR").ToString) > 0 And Len(cDB.ProfileRow("PFFTPUSR").ToString) > 0 Then
                                    strBUG = "AUS-105S"
                                    subPROTOKOLL("... vom SFTP-Server " & cDB.ProfileRow("PFFTPADR").ToString)
                                    Call subIMPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD").ToString, cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                End If
                            Else
                                If Len(cDB.ProfileRow("PFFTPADR").ToString) > 0 And Len(cDB.ProfileRow("PFFTPUSR").ToString) > 0 Then
                                    strBUG = "AUS-105"
                                    subPROTOKOLL("... vom FTP-Server " & cDB.ProfileRow("PFFTPADR").ToString)
                                    Call subIMPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                End If
                            End If
                        End If

                        strBUG = "AUS-106"
                        ' The network folder import runs in addition to any server import, so one
                        ' profile can collect files from both sources in the same run.
                        If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                            If cDB.ProfileRow("PFEXPATH").ToString <> "" Then
                                strBUG = "AUS-107"
                                subPROTOKOLL("... vom Netzwerklaufwerk von " & cDB.ProfileRow("PFEXPATH").ToString)
                                Call subIMPNETZ(cDB.ProfileRow("PFEXPATH"))
                            End If
                        End If
                        '--------------------------------------------
                        strBUG = "AUS-108"
                        subPROTOKOLL("buche Daten")
                        ' Books everything now in IMPORT, including files fetched for earlier
                        ' profiles that were not booked yet.
                        Call subBUCHEN()
                        '// subBUCHEN setzt Profil und Mandant der gebuchten Dateien; die des Profils wieder herstellen
                        cDB.ProfileRow = row
                        ' The export queries below filter on strPcMANR and strPcSTORT, so these
                        ' must hold this profile's values again after booking.
                        strPcMANR = cDB.ProfileRow("PFMANR")
                        strPcSTORT = cDB.ProfileRow("PFSTORT")
                        ' Second flag check after booking: a stop request during import or booking
                        ' ends the run before any export files are written.
                        If System.IO.File.Exists(strAKTIV) = False Then
                            subPROTOKOLL("EXCAKTIV fehlt, Programm beenden")
                            bolENDE = True
                            Timer1.Enabled = True
                            Exit Sub
                        End If


                        ' Daten an Stempeluhren senden
                        '//============================================================
                        subPROTOKOLL("übertrage Daten an Stempeluhren")
                        With cDB
                            '//-------------------------------------------------------
                            strBUG = "AUS-109"
                            ' Active staff of this mandant and location joined with the clocks at
                            ' that location, so each person appears once per clock; sorting by
                            ' clock number keeps each clock's rows together. The two ?
                            ' placeholders take mandant and location.
                            strPcSQL = "SELECT tblPersonal.PNMANR, tblPersonal.PNSTORT, tblStempeluhr.SUNR, tblPersonal.PNNR, "
                            strPcSQL = strPcSQL & "tblPersonal.PNNACH, tblPersonal.PNVOR, tblPersonal.PNRESTURL, tblPersonal.PNAENDDAT, tblPersonal.PNZKSALDO, "
                            strPcSQL = strPcSQL & "tblStempeluhr.SUTRANSTYP "
                            strPcSQL = strPcSQL & "From tblStempeluhr INNER JOIN tblPersonal ON (tblStempeluhr.SUSTORT = "
                            strPcSQL = strPcSQL & "tblPersonal.PNSTORT) And (tblStempeluhr.SUMANR = tblPersonal.PNMANR) "
                            strPcSQL = strPcSQL & "WHERE (((tblPersonal.PNMANR)=?) AND ((tblPersonal.PNSTORT)=?) AND "
                            strPcSQL = strPcSQL & "((tblPersonal.PNAKTIV)=True)) "
                            strPcSQL = strPcSQL & "ORDER BY tblPersonal.PNMANR, tblPersonal.PNSTORT, tblStempeluhr.SUNR;"
                            strBUG = "AUS-111"
                            subPROTOKOLL("stelle Personaldaten zusammen")
                            If .tPN_OPEN_SQL = True Then
                                strBUG = "AUS-112"
                                ' Group state is reset: no current clock, and delivery type 0, so
                                ' the first row does not try to finish a previous file.
                                strFILADR = ""
                                intZAHL = 0
                                strBUG = "AUS-113"
                                For Each rowPNF As DataRow In .PersonDetailTable.Rows
                                    .PersonDetailRow = rowPNF
                                    ' Group change. Example with clock numbers 7, 7, 9: row one
                                    ' finds type 0 and only opens clock 7's file, row two appends,
                                    ' row three first delivers clock 7's file and then opens clock
                                    ' 9's; clock 9 is delivered after the loop.
                                    If .PersonDetailRow("SUNR").ToString <> strFILADR Then

                                        ' Auftrag erstellen >>> Datei umbenennen
                                        Select Case intZAHL
                                            ' Delivery type 1 of the previous clock: the file is
                                            ' moved to the profile's export path, but only when
                                            ' that path column is set; otherwise it stays in
                                            ' EXPORT.
                                            Case Is = 1
                                                strBUG = "AUS-115"
                                                '//--------------------
                                                ' .LDAP-Datei ablegen, NADR in ADR umbenennen
                                                If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                                    strBUG = "AUS-116"
                                                    ' strFILAUFTMP still holds the previous clock's bare
                                                    ' name; .NADR becomes .ADR, e.g. 7_ followed by the
                                                    ' date and .NADR becomes the same name with .ADR,
                                                    ' placed in strDIR.
                                                    strFILADL = Replace(strFILAUFTMP, ".NADR", ".ADR")
                                                    strFILADL = System.IO.Path.Combine(strDIR, strFILADL)
                                                    strBUG = "AUS-117"
                                                    ' An existing target from an earlier run the same
                                                    ' day is deleted first, because File.Move with two
                                                    ' arguments throws when the destination exists.
                                                    If System.IO.File.Exists(strFILADL) Then
                                                        strBUG = "AUS-118"
                                                        System.IO.File.Delete(strFILADL)
                                                    End If
                                                    strBUG = "AUS-119"
                                                    subPROTOKOLL("Pers.-Daten kopiere von:" & strFILNADTMP)
                                                    subPROTOKOLL("Pers.-Daten kopiere nach:" & strFILADL)
                                                    System.IO.File.Move(strFILNADTMP, strFILADL)
                                                End If

                                            ' Delivery type 2: the file is renamed to .ADR inside
                                            ' EXPORT and then uploaded.
                                            Case Is = 2
                                                '//--------------------
                                                ' .LDAP-Datei NADR in ADR umbenennen
                                                strFILADL = Replace(strFILNADTMP, ".NADR", ".ADR")
                                                strBUG = "AUS-120A"
                                                If System.IO.File.Exists(strFILADL) Then
                                                    strBUG = "AUS-120B"
                                                    System.IO.File.Delete(strFILADL)
                                                End If
                                                strBUG = "AUS-120C"
                                                subPROTOKOLL("Pers.-Daten kopiere von:" & strFILNADTMP)
                                                subPROTOKOLL("Pers.-Daten kopiere nach:" & strFILADL)
                                                System.IO.File.Move(strFILNADTMP, strFILADL)

                                                ' .LDAP-Datei übertragen
                                                strBUG = "AUS-120D"
                                                subPROTOKOLL("übertrage Datei auf FTP-Server")
                                                ' With SFTP the whole EXPORT folder is uploaded and
                                                ' emptied; with plain FTP only this .ADR file is
                                                ' uploaded and then deleted.
                                                If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                                    Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                                Else
                                                    Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILADL)
                                                End If

                                        End Select
                                        strBUG = "AUS-121"
                                        subPROTOKOLL("Exportdatei definieren")
                                        ' These are reassigned only after the Select above,
                                        ' because that Select works on the previous clock's
                                        ' values. SUTRANSTYP decides delivery for the new clock: 1
                                        ' network path, 2 server; any other value leaves the file
                                        ' in EXPORT.
                                        intZAHL = CInt(.PersonDetailRow("SUTRANSTYP"))
                                        strFILADR = .PersonDetailRow("SUNR").ToString
                                        ' Working name is the clock number, an underscore, today
                                        ' as yyMMdd and the suffix .NADR; only the delivery step
                                        ' renames it to .ADR, so an unfinished file does not carry
                                        ' the final name.
                                        strFILAUFTMP = strFILADR & "_" & Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Today(), "yyMMdd") & ".NADR"
                                        strFILNADTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                    End If

                                    Dim objWRITER As StreamWriter
                                    ' Opened in append mode with the system's default ANSI code
                                    ' page, so a .NADR file of the same name already in EXPORT is
                                    ' extended rather than replaced.
                                    objWRITER = New System.IO.StreamWriter(strFILNADTMP, True, System.Text.Encoding.Default)
                                    objWRITER.AutoFlush = True
                                    strBUG = "AUS-122"
                                    ' One line per person:
                                    ' PNNR|PNNACH|PNVOR|PNRESTURL|PNZKSALDO|0| with a trailing
                                    ' separator; umlauts are spelled out before the line goes
                                    ' through funENCRYP.
                                    strPcINH = .PersonDetailRow("PNNR").ToString & "|"
                                    strPcINH = strPcINH & .PersonDetailRow("PNNACH").ToString & "|"
                                    strPcINH = strPcINH & .PersonDetailRow("PNVOR").ToString & "|"
                                    strPcINH = strPcINH & .PersonDetailRow("PNRESTURL").ToString & "|"
                                    strPcINH = strPcINH & .PersonDetailRow("PNZKSALDO").ToString & "|"
                                    strPcINH = strPcINH & "0|"
                                    strPcINH = Replace(strPcINH, "ü", "ue")
                                    strPcINH = Replace(strPcINH, "ä", "ae")
                                    strPcINH = Replace(strPcINH, "ö", "oe")
                                    strPcINH = Replace(strPcINH, "Ü", "Ue")
                                    strPcINH = Replace(strPcINH, "Ä", "Ae")
                                    strPcINH = Replace(strPcINH, "Ö", "Oe")
                                    strPcINH = Replace(strPcINH, "ß", "ss")
                                    strPcINH = funENCRYP(strPcINH)
                                    objWRITER.WriteLine(strPcINH)
                                    ' The writer is opened and closed for each row, so the file is
                                    ' complete on disk before any group change moves or uploads
                                    ' it.
                                    objWRITER.Close()
                                Next rowPNF
                                ' Auftrag erstellen >>> Datei umbenennen
                                strBUG = "AUS-127"
                                ' Delivers the last clock's file after the loop with the same two
                                ' cases; when the query returned no rows, intZAHL is still 0 and
                                ' nothing happens.
                                Select Case intZAHL
                                    Case Is = 1
                                        strBUG = "AUS-128"
                                        subPROTOKOLL("übertrage Datei in Zielordner")
                                        If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                            strBUG = "AUS-128B"
                                            strFILADL = Replace(strFILAUFTMP, ".NADR", ".ADR")
                                            strFILADL = System.IO.Path.Combine(strDIR, strFILADL)
                                            strBUG = "AUS-128C"
                                            If System.IO.File.Exists(strFILADL) Then
                                                strBUG = "AUS-128D"
                                                System.IO.File.Delete(strFILADL)
                                            End If
                                            strBUG = "AUS-128E"
                                            subPROTOKOLL("kopiere von:" & strFILNADTMP)
                                            subPROTOKOLL("kopiere nach:" & strFILADL)
                                            System.IO.File.Move(strFILNADTMP, strFILADL)
                                        End If

                                    Case Is = 2
                                        strBUG = "AUS-129A"
                                        strFILADL = Replace(strFILNADTMP, ".NADR", ".ADR")
                                        If System.IO.File.Exists(strFILADL) Then
                                            strBUG = "AUS-129B"
                                            System.IO.File.Delete(strFILADL)
                                        End If
                                        strBUG = "AUS-129C"
                                        subPROTOKOLL("kopiere von:" & strFILNADTMP)
                                        subPROTOKOLL("kopiere nach:" & strFILADL)
                                        System.IO.File.Move(strFILNADTMP, strFILADL)
                                        subPROTOKOLL("übertrage Datei auf FTP-Server")
                                        If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                            Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                        Else
                                            Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILADL)
                                        End If

                                End Select
                                strBUG = "AUS-129-6"
                                ' Closes the personnel query before the order query reuses
                                ' strPcSQL.
                                .tPN_CLOSE_SQL()
                            End If

                            ' Auftraege senden
                            '//============================================================
                            subPROTOKOLL("Daten an Stempeluhr senden")
                            strBUG = "AUS-128"
                            ' Every order of the mandant and location paired with each clock
                            ' there, sorted by clock number; there is no filter on active flag or
                            ' transfer date here.
                            strPcSQL = "Select tblStempeluhr.SUMANR, tblStempeluhr.SUSTORT, tblStempeluhr.SUNR, tblAuftrag.AUNR, tblAuftrag.AUBEZ, tblStempeluhr.SUTRANSTYP "
                            strPcSQL = strPcSQL & "From tblAuftrag INNER JOIN tblStempeluhr On (tblAuftrag.AUSTORT = tblStempeluhr.SUSTORT) And "
                            strPcSQL = strPcSQL & "(tblAuftrag.AUMANR = tblStempeluhr.SUMANR) "
                            strPcSQL = strPcSQL & "WHERE (((tblAuftrag.AUMANR)=?) AND ((tblAuftrag.AUSTORT)=?)) "
                            strPcSQL = strPcSQL & "ORDER BY tblStempeluhr.SUMANR, tblStempeluhr.SUSTORT, tblStempeluhr.SUNR;"
                            strBUG = "AUS-129"
                            If .tAU_OPEN_SQL = True Then
                                strBUG = "AUS-130"
                                strFILADR = ""
                                ' Group state is reset for the order files, with the same
                                ' group-change pattern as the personnel export.
                                intZAHL = 0
                                For Each rowAUF As DataRow In .OrderDetailTable.Rows
                                    .OrderDetailRow = rowAUF
                                    strBUG = "AUS-131"
                                    If (strFILADR <> .OrderDetailRow("SUNR").ToString) Then
                                        strBUG = "AUS-132"
                                        ' .AUF-Datei der vorigen Uhr in Zielordner verschieben
                                        Select Case intZAHL
                                            Case Is = 1
                                                If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                                    strFILADL = System.IO.Path.Combine(strDIR, strFILAUFTMP)
                                                    If System.IO.File.Exists(strFILADL) Then
                                                        System.IO.File.Delete(strFILADL)
                                                    End If
                                                    System.IO.File.Move(strFILUSTMP, strFILADL)
                                                End If
                                            Case Is = 2
                                                If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                                    ' SFTP uploads and empties the whole EXPORT folder;
                                                    ' plain FTP uploads and deletes only the previous
                                                    ' clock's .AUF file.
                                                    Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                                Else
                                                    Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILUSTMP)
                                                End If
                                        End Select
                                        intZAHL = CInt(.OrderDetailRow("SUTRANSTYP"))
                                        strFILADR = .OrderDetailRow("SUNR").ToString
                                        ' .AUF files are written under their final name directly,
                                        ' with no temporary suffix as used for the personnel
                                        ' files.
                                        strFILAUFTMP = strFILADR & "_" & Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Today(), "yyMMdd") & ".AUF"
                                    End If
                                    strBUG = "AUS-133"
                                    strPcINH = .OrderDetailRow("AUNR").ToString & "|"
                                    ' AUBEZ is cut to its first 100 characters and trimmed.
                                    ' funENCRYP runs before the newline is added, so the line
                                    ' break stays outside the encrypted text.
                                    strPcINH = strPcINH & Trim(Microsoft.VisualBasic.Left(.OrderDetailRow("AUBEZ").ToString, 100)) & "|"
                                    strPcINH = funENCRYP(strPcINH)
                                    strPcINH = strPcINH & Environment.NewLine

                                    ' The full path is rebuilt for each row; WriteAllText creates
                                    ' the file for a clock's first order and AppendAllText adds
                                    ' the rest.
                                    strFILUSTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                    If System.IO.File.Exists(strFILUSTMP) = False Then
                                        System.IO.File.WriteAllText(strFILUSTMP, strPcINH)
                                    Else
                                        System.IO.File.AppendAllText(strFILUSTMP, strPcINH)
                                    End If
                                Next rowAUF
                                ' .AUF-Datei in Zielordner verschieben
                                strBUG = "AUS-138"
                                ' Delivers the last clock's .AUF file after the loop; with no rows
                                ' intZAHL is 0 and nothing is moved or uploaded.
                                Select Case intZAHL
                                    Case Is = 1
                                        strBUG = "AUS-139"
                                        If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                            strBUG = "AUS-139-1"
                                            strFILUSTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                            strFILADL = System.IO.Path.Combine(strDIR, strFILAUFTMP)
                                            strBUG = "AUS-139-2"
                                            If System.IO.File.Exists(strFILADL) Then
                                                strBUG = "AUS-139-3"
                                                System.IO.File.Delete(strFILADL)
                                            End If
                                            strBUG = "AUS-139-4"
                                            System.IO.File.Move(strFILUSTMP, strFILADL)
                                        End If

                                    Case Is = 2
                                        strBUG = "AUS-139-5"
                                        If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                            Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                        Else
                                            Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILUSTMP)
                                        End If

                                End Select

                                strBUG = "AUS-139-6"
                                .tAU_CLOSE_SQL()
                            End If
                            '//---------------------------------------
                            ' Daten an Stempeluhr senden - Urlaubsanträge
                            '//------------------------------------------------------
                            subPROTOKOLL("Urlaubsanträge an Stempeluhr senden")
                            strBUG = "AUS-140"
                            '//-------------------------------------------------------
                            strBUG = "AUS-141"
                            ' Leave requests of the mandant and location joined with the clocks
                            ' there, sorted by person number and status.
                            strPcSQL = "SELECT tblStempeluhr.SUNR, tblUrlaubsantrag.UAPNNR, tblUrlaubsantrag.UASTATUS, tblUrlaubsantrag.UAVONDAT, tblUrlaubsantrag.UAVONTYP, "
                            strPcSQL = strPcSQL & "tblUrlaubsantrag.UABISDAT, tblUrlaubsantrag.UABISTYP, tblUrlaubsantrag.UAURLTYP, tblUrlaubsantrag.UAERFDAT, "
                            strPcSQL = strPcSQL & "tblUrlaubsantrag.UABEARBDAT, tblUrlaubsantrag.UAGENDAT, tblUrlaubsantrag.UAABGELDAT, tblUrlaubsantrag.UABESCHDAT, "
                            strPcSQL = strPcSQL & "tblUrlaubsantrag.UABEMERK, tblStempeluhr.SUTRANSTYP, tblUrlaubsantrag.UALFDNR "
                            strPcSQL = strPcSQL & "From tblUrlaubsantrag INNER JOIN tblStempeluhr ON (tblUrlaubsantrag.UASTORT = tblStempeluhr.SUSTORT) AND "
                            strPcSQL = strPcSQL & "(tblUrlaubsantrag.UAMANR = tblStempeluhr.SUMANR) "
                            strPcSQL = strPcSQL & "WHERE (((tblUrlaubsantrag.UAMANR)=?) AND ((tblUrlaubsantrag.UASTORT)=?) AND ((tblUrlaubsantrag.UASTATUS)<?)) OR "
                            strPcSQL = strPcSQL & "(((tblUrlaubsantrag.UAMANR)=?) AND ((tblUrlaubsantrag.UASTORT)=?) AND ((DateDiff('d',[UABESCHDAT],Now()))<?) AND "
                            strPcSQL = strPcSQL & "((tblUrlaubsantrag.UASTATUS)=?)) "
                            strPcSQL = strPcSQL & "ORDER BY tblUrlaubsantrag.UAPNNR, tblUrlaubsantrag.UASTATUS;"
                            strBUG = "AUS-151"
                            ' The seven values fill the ? placeholders in order: mandant,
                            ' location, status below 9; then mandant, location, fewer than 65 days
                            ' since UABESCHDAT, status 9. E.g. a status-9 request with UABESCHDAT
                            ' 30 days back is sent, one 70 days back is not.
                            .LeaveRequestDetailCommand = .CRECOMM(strPcSQL, strPcMANR, strPcSTORT, 9, strPcMANR, strPcSTORT, 65, 9)
                            If .tUA_OPEN_SQL = True Then
                                strBUG = "AUS-152"
                                strFILADR = ""
                                intZAHL = 0
                                strBUG = "AUS-153"
                                For Each rowUAF As DataRow In .LeaveRequestDetailTable.Rows
                                    .LeaveRequestDetailRow = rowUAF
                                    ' Same group change as above, keyed on the clock number of
                                    ' each leave row.
                                    If (strFILADR <> .LeaveRequestDetailRow("SUNR").ToString) Then
                                        strBUG = "AUS-154"
                                        Select Case intZAHL
                                            Case Is = 1
                                                strBUG = "AUS-155"
                                                If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                                    strBUG = "AUS-156"
                                                    ' The paths are rebuilt from strFILAUFTMP, which
                                                    ' still names the previous clock's .UAS file at this
                                                    ' point.
                                                    strFILUSTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                                    strFILADL = System.IO.Path.Combine(strDIR, strFILAUFTMP)
                                                    strBUG = "AUS-157"
                                                    If System.IO.File.Exists(strFILADL) Then
                                                        strBUG = "AUS-158"
                                                        System.IO.File.Delete(strFILADL)
                                                    End If
                                                    strBUG = "AUS-159"
                                                    System.IO.File.Move(strFILUSTMP, strFILADL)
                                                End If
                                            ' Plain FTP uploads strFILNADTMP, which still holds
                                            ' the previous clock's .UAS path; SFTP uploads the
                                            ' whole EXPORT folder.
                                            Case Is = 2
                                                strBUG = "AUS-160"
                                                If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                                    Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                                Else
                                                    Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILNADTMP)
                                                End If

                                        End Select
                                        strBUG = "AUS-161"
                                        intZAHL = CInt(.LeaveRequestDetailRow("SUTRANSTYP"))
                                        strFILADR = .LeaveRequestDetailRow("SUNR").ToString
                                        ' .UAS files also get their final name at once;
                                        ' strFILNADTMP keeps the full path for the writer below.
                                        strFILAUFTMP = strFILADR & "_" & Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Today(), "yyMMdd") & ".UAS"
                                        strFILNADTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                    End If
                                    '//---------------------------------------------
                                    Dim objWRITER As StreamWriter
                                    ' Append mode with the default ANSI code page, one open and
                                    ' close per row as in the personnel export.
                                    objWRITER = New System.IO.StreamWriter(strFILNADTMP, True, System.Text.Encoding.Default)
                                    objWRITER.AutoFlush = True
                                    strBUG = "AUS-162"
                                    ' Line layout:
                                    ' UAPNNR|UASTATUS|UAVONDAT|UAVONTYP|UABISDAT|UABISTYP|UAURLTYP|,
                                    ' then five optional dates, then UABEMERK|UALFDNR|. Dates are
                                    ' written as dd.MM.yyyy, and a null optional date leaves an
                                    ' empty field so the field positions stay fixed.
                                    strPcINH = .LeaveRequestDetailRow("UAPNNR").ToString & "|"
                                    strPcINH = strPcINH & (.LeaveRequestDetailRow("UASTATUS").ToString) & "|"
                                    strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UAVONDAT"), "dd.MM.yyyy") & "|"
                                    strPcINH = strPcINH & (.LeaveRequestDetailRow("UAVONTYP").ToString) & "|"
                                    strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UABISDAT"), "dd.MM.yyyy") & "|"
                                    strPcINH = strPcINH & (.LeaveRequestDetailRow("UABISTYP").ToString) & "|"
                                    strPcINH = strPcINH & (.LeaveRequestDetailRow("UAURLTYP").ToString) & "|"
                                    If .LeaveRequestDetailRow("UAERFDAT") IsNot System.DBNull.Value Then
                                        strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UAERFDAT"), "dd.MM.yyyy") & "|"
                                    Else
                                        strPcINH = strPcINH & "|"
                                    End If
                                    If .LeaveRequestDetailRow("UABEARBDAT") IsNot System.DBNull.Value Then
                                        strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UABEARBDAT"), "dd.MM.yyyy") & "|"
                                    Else
                                        strPcINH = strPcINH & "|"
                                    End If
                                    If .LeaveRequestDetailRow("UAGENDAT") IsNot System.DBNull.Value Then
                                        strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UAGENDAT"), "dd.MM.yyyy") & "|"
                                    Else
                                        strPcINH = strPcINH & "|"
                                    End If
                                    If .LeaveRequestDetailRow("UAABGELDAT") IsNot System.DBNull.Value Then
                                        strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UAABGELDAT"), "dd.MM.yyyy") & "|"
                                    Else
                                        strPcINH = strPcINH & "|"
                                    End If
                                    If .LeaveRequestDetailRow("UABESCHDAT") IsNot System.DBNull.Value Then
                                        strPcINH = strPcINH & Format(.LeaveRequestDetailRow("UABESCHDAT"), "dd.MM.yyyy") & "|"
                                    Else
                                        strPcINH = strPcINH & "|"
                                    End If
                                    strPcINH = strPcINH & .LeaveRequestDetailRow("UABEMERK").ToString & "|"
                                    strPcINH = strPcINH & .LeaveRequestDetailRow("UALFDNR").ToString & "|"
                                    ' Umlauts and ß in names and remarks are spelled out before
                                    ' encryption, as in the personnel lines.
                                    strPcINH = Replace(strPcINH, "ü", "ue")
                                    strPcINH = Replace(strPcINH, "ä", "ae")
                                    strPcINH = Replace(strPcINH, "ö", "oe")
                                    strPcINH = Replace(strPcINH, "Ü", "Ue")
                                    strPcINH = Replace(strPcINH, "Ä", "Ae")
                                    strPcINH = Replace(strPcINH, "Ö", "Oe")
                                    strPcINH = Replace(strPcINH, "ß", "ss")
                                    strPcINH = funENCRYP(strPcINH)
                                    objWRITER.WriteLine(strPcINH)
                                    objWRITER.Close()

                                    '//----------------------------------------------
                                Next rowUAF

                                ' .UAS-Datei in Zielordner verschieben
                                strBUG = "AUS-164"
                                ' Delivers the last clock's .UAS file after the loop, following
                                ' the same two cases as inside the loop.
                                Select Case intZAHL
                                    Case Is = 1
                                        strBUG = "AUS-165"
                                        If cDB.ProfileRow("PFEXPATH") IsNot System.DBNull.Value Then
                                            strBUG = "AUS-166"
                                            strFILUSTMP = System.IO.Path.Combine(strDIREXP, strFILAUFTMP)
                                            strFILADL = System.IO.Path.Combine(strDIR, strFILAUFTMP)
                                            strBUG = "AUS-167"
                                            If System.IO.File.Exists(strFILADL) Then
                                                strBUG = "AUS-168"
                                                System.IO.File.Delete(strFILADL)
                                            End If
                                            strBUG = "AUS-169"
                                            System.IO.File.Move(strFILUSTMP, strFILADL)
                                        End If

                                    Case Is = 2
                                        strBUG = "AUS-170"
                                        If CBool(cDB.ProfileRow("PFSFTP")) = True Then
                                            Call subEXPSFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPFPT").ToString, cDB.ProfileRow("PFFTPSTO").ToString)
                                        Else
                                            Call subEXPFTP(cDB.ProfileRow("PFFTPADR"), cDB.ProfileRow("PFFTPUSR"), cDB.ProfileRow("PFFTPPWD"), cDB.ProfileRow("PFFTPSTO").ToString, strFILNADTMP)
                                        End If

                                End Select
                                strBUG = "AUS-171"
                                .tUA_CLOSE_SQL()
                            End If
                        End With
                    Next row
                End If
            End If
            subPROTOKOLL("<ausführen> beendet")
            ' The three shared connections are closed and disposed at the end of each run that did
            ' not throw.
            cDB.FileConnection.Close()
            cDB.FileConnection.Dispose()
            cDB.conTMP.Close()
            cDB.conTMP.Dispose()
            cDB.MessageConnection.Close()
            cDB.MessageConnection.Dispose()

            ' The exchange timer is restarted with the configured minutes only here, after a run
            ' without exception; Timer1 resumes as well, and the next run time is shown.
            tmrEXCHANGE.Enabled = True
            tmrEXCHANGE.Interval = intPcIVAL * 60000        '//Interval starten
            subPROTOKOLL("Exchange-Timer aktiviert.")
            Timer1.Enabled = True
            txtINTVAL.Text = Format(DateAdd(DateInterval.Minute, intPcIVAL, Now), "HH:mm:ss")
        Catch ex As Exception
            ' Unlike the transfer routines, an error here is only logged and ends the application
            ' instead of waiting for the next interval.
            subPROTOKOLL("QUISY Time / Fehler bei Zeitinterval(" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source)
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' Uploads one local file over plain FTP into the QTIN folder below strFTPSTA and then deletes
    ''' the local copy. It logs and shows progress in lblMESS and reports exceptions in a message
    ''' box.
    ''' </summary>
    Private Sub subEXPFTP(ByVal strFTPADR As String, ByVal strFTPUSR As String, ByVal strFTPPWD As String, ByVal strFTPSTA As String, ByVal strLOCFILE As String)
        Dim strZIEL As String

        ' An empty address means the profile has no server; nothing is done.
        If strFTPADR = "" Then Exit Sub

        Try
            strBUG = "FTP-510"
            ' The client is created before the connection check, with the profile's address, user
            ' and password.
            oFTP = New sevSoft.FTPClient(strFTPADR, strFTPUSR, strFTPPWD)

            'hier auf Internet testen.
            If TestInternetConn() = "NO_INTERNET" Then
                ' On NO_INTERNET the user is told, the event is logged, and the method returns
                ' without uploading; the local file stays.
                strTXT = Now & " - ACHTUNG! Keine Verbindung zum FTP-Server! Bitte  S O F O R T  in IT-Abteilung melden!"
                MessageBox.Show(strTXT)
                subPROTOKOLL(strTXT)
                Exit Sub
            End If

            strBUG = "FTP-520"
            strTXT = Now & " - Verbindung zum FTP-Server ist hergestellt. "
            subPROTOKOLL(strTXT)
            lblMESS.Text = "Verbindung zum FTP-Server ist hergstellt."
            lblMESS.Refresh()

            'für Hochladen: QTIN Dateien übertragen
            'Zielverzeichnis: \QTIN
            '//-------------------------------------
            strBUG = "FTP-580"
            ' The target handles a base with or without a trailing slash, e.g. /data and /data/
            ' both give /data/QTIN/ followed by the local file name.
            If strFTPSTA.EndsWith("/") Then
                strZIEL = strFTPSTA & "QTIN/" & System.IO.Path.GetFileName(strLOCFILE)
            Else
                strZIEL = strFTPSTA & "/QTIN/" & System.IO.Path.GetFileName(strLOCFILE)
            End If
            ' FileUpload reports success as a Boolean; on failure the client's ErrorMessage text
            ' is written to the protocol.
            If oFTP.FileUpload(strLOCFILE, strZIEL) = True Then
                strTXT = Now & " - " & strLOCFILE & " hochgeladen"
                subPROTOKOLL(strTXT)
                lblMESS.Text = "Datei " & strLOCFILE & " hochgeladen"
                lblMESS.Refresh()
            Else
                strTXT = Now & " - F E H L E R   FTP-Upload Datei " & strLOCFILE & ": " & oFTP.ErrorMessage
                subPROTOKOLL(strTXT)
            End If
            strBUG = "FTP-590"
            'Datei löschen
            System.IO.File.Delete(strLOCFILE)
            strTXT = Now & " - " & strLOCFILE & " gelöscht."
            subPROTOKOLL(strTXT)

            oFTP.Dispose()
            lblMESS.Text = "Verbindung zum FTP-Server ist geschlossen."
            lblMESS.Refresh()
        Catch ex As Exception
            ' Step code and the tail of the stack trace are shown and logged.
            strMELD = "QUISY time / Fehler beim Import FTP (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
        End Try

    End Sub

    ''' <summary>
    ''' Downloads .BUC and .UAN files from the QTOUT folder below strFTPSTA over plain FTP into the
    ''' IMPORT folder and deletes each from the server after a successful download. Unlike
    ''' subIMPSFTP there is no marker handshake. The client is disposed on each exit path shown,
    ''' including the Catch.
    ''' </summary>
    Private Sub subIMPFTP(ByVal strFTPADR As String, ByVal strFTPUSR As String, ByVal strFTPPWD As String, ByVal strFTPSTA As String)
        Dim strREMFILE As String
        Dim strLOCFILE As String
        Dim strZIEL As String

        Try

            'hier verbindung aufbauen
            strBUG = "FTP-110"
            ' The client is created first so it can be disposed if the connection check fails.
            oFTP = New sevSoft.FTPClient(strFTPADR, strFTPUSR, strFTPPWD)

            'hier auf Internet testen.
            If TestInternetConn() = "NO_INTERNET" Then
                ' No connection: only a protocol line is written, with no message box, and the
                ' method returns after disposing the client.
                subPROTOKOLL("KEINE Verbindung zum FTP-Server" & strFTPADR)
                oFTP.Dispose()
                Exit Sub
            End If

            strBUG = "FTP-120"
            strTXT = Now & " - Verbindung zum FTP-Server ist hergestellt. "
            subPROTOKOLL(strTXT)
            lblMESS.Text = "Verbindung zum FTP-Server ist hergstellt."
            lblMESS.Refresh()

            'für Herunterladen: QTOUT Dateien übertragen
            'Quellverzeichnis: \QTOUT
            '//-------------------------------------
            If strFTPSTA.EndsWith("/") Then
                ' Source folder with or without a trailing slash, e.g. /data and /data/ both give
                ' /data/QTOUT.
                strZIEL = strFTPSTA & "QTOUT"
            Else
                strZIEL = strFTPSTA & "/QTOUT"
            End If
            dirList = oFTP.DirectoryInfo(strZIEL)
            strBUG = "FTP-130"
            ' An empty ErrorMessage means the listing succeeded; otherwise nothing is downloaded
            ' and no error is logged.
            If oFTP.ErrorMessage.Length = 0 Then
                strBUG = "FTP-140"
                For Each item As sevSoft.FTPClient.FTPItem In dirList.GetFiles
                    strBUG = "FTP-150"
                    ' Only names ending in BUC or UAN (case-sensitive) are fetched; other files
                    ' stay on the server.
                    If (item.Filename.EndsWith("BUC") Or item.Filename.EndsWith("UAN")) Then
                        strBUG = "FTP-160"
                        If strZIEL.EndsWith("/") Then
                            strREMFILE = strZIEL & item.Filename
                        Else
                            strREMFILE = strZIEL & "/" & item.Filename
                        End If
                        strBUG = "FTP-170"
                        ' An existing local file of the same name is deleted first so the download
                        ' replaces it.
                        strLOCFILE = strDIRIMP & "\" & item.Filename
                        If System.IO.File.Exists(strLOCFILE) Then
                            System.IO.File.Delete(strLOCFILE)
                        End If
                        strBUG = "FTP-180"
                        ' The remote file is deleted only after a successful binary download, so a
                        ' failed one stays on the server for the next run.
                        If oFTP.FileDownload(strREMFILE, strLOCFILE, sevSoft.FTPClient.TransferMode.Binary) Then
                            strTXT = Now & " - " & strLOCFILE & " empfangen"
                            subPROTOKOLL(strTXT)
                            lblMESS.Text = "Datei " & strLOCFILE & " empfangen"
                            lblMESS.Refresh()
                            strBUG = "FTP-190"
                            oFTP.FileDelete(strREMFILE)
                            strTXT = Now & " - " & strLOCFILE & " gelöscht."
                            subPROTOKOLL(strTXT)
                        Else
                            strTXT = Now & " - F E H L E R   FTP-Download Datei " & strREMFILE & ": " & oFTP.ErrorMessage
                            subPROTOKOLL(strTXT)
                        End If
                    End If
                Next
            End If
            oFTP.Dispose()
            lblMESS.Text = "Verbindung zum FTP-Server ist geschlossen."
            lblMESS.Refresh()
        Catch ex As Exception
            ' The client is disposed if it was created before the exception.
            If oFTP IsNot Nothing Then oFTP.Dispose()
            strMELD = "QUISY time / Fehler beim Import FTP (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
        End Try
    End Sub

    ''' <summary>
    ''' Moves .BUC and .UAN files from a network folder into the IMPORT folder, replacing files of
    ''' the same name there. A missing folder is only logged. A FileNotFoundException ends the
    ''' method silently, with neither log entry nor message; other exceptions are logged and shown.
    ''' </summary>
    Private Sub subIMPNETZ(ByVal strDIRNETZ As String)
        Dim strLOCFILE As String


        Try
            strBUG = "FTP-310"
            ' A trailing backslash is dropped unless the path is a drive root, e.g. \\srv\share\
            ' becomes \\srv\share while C:\ (length 3) stays as it is.
            If strDIRNETZ.EndsWith("\") And strDIRNETZ.Length > 3 Then
                strDIRNETZ = strDIRNETZ.Substring(0, strDIRNETZ.Length - 1)
            End If

            If System.IO.Directory.Exists(strDIRNETZ) Then
                strBUG = "FTP-320"
                Dim folder As New System.IO.DirectoryInfo(strDIRNETZ)
                strBUG = "FTP-330"
                ' The *.* pattern lists all files of the folder, subfolders excluded.
                Dim fileList() As System.IO.FileInfo = folder.GetFiles("*.*")
                strBUG = "FTP-340"
                For Each fileItem As System.IO.FileInfo In fileList

                    strBUG = "FTP-350"
                    ' Fills the strSP... fields for the current file; the filter below works on
                    ' the full name instead.
                    subSPLITPATH(fileItem.FullName)

                    ' Only names ending in BUC or UAN (case-sensitive) are taken; other files stay
                    ' in the network folder.
                    If (fileItem.FullName.EndsWith("BUC") Or fileItem.FullName.EndsWith("UAN")) Then
                        strBUG = "FTP-360"
                        strLOCFILE = strDIRIMP & "\" & fileItem.Name
                        If System.IO.File.Exists(strLOCFILE) Then
                            System.IO.File.Delete(strLOCFILE)
                        End If

                        '// Datei aus dem Netzwerkordner in den Importordner verschieben
                        strBUG = "FTP-370"
                        ' Move rather than copy, so a file is taken from the network folder only
                        ' once; the earlier delete keeps File.Move from failing on an existing
                        ' target.
                        System.IO.File.Move(fileItem.FullName, strLOCFILE)
                        subPROTOKOLL(fileItem.Name & " verschoben nach " & strLOCFILE)

                    End If

                Next
            Else
                ' Missing network folder: logged only, no message box, and the run continues with
                ' booking.
                strMELD = " - Der Netzwerkordner fehlt: " & strDIRNETZ
                strTXT = Now & " - " & strMELD
                subPROTOKOLL(strTXT)
            End If
        Catch fileNotFound As System.IO.FileNotFoundException
        Catch ex As Exception
            strMELD = "QUISY Time / Fehler beim Import Netzwerkordner (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
        End Try

    End Sub

    ''' <summary>
    ''' Books the files in IMPORT into the database. First the .BUC booking files: each line becomes
    ''' a row in tblBuchungenPositionen, and a booking calendar row for the person and day is
    ''' created when none exists. Then the .UAN files: each line creates or updates a leave request.
    ''' Processed files are deleted. An exception stops the remaining work of this call, and the
    ''' file being read stays in IMPORT.
    ''' </summary>
    Private Sub subBUCHEN()
        Dim strMANR, strSTORT As String
        Dim strPNNR As String
        Dim lngKEY As Long
        Dim strDATUM, strDATUMN As String
        Dim strZEIT1, strZEIT2 As String
        Dim strKOMM As String
        Dim strZ As String
        Dim strSPL() As String
        Dim strSPLINH() As String
        Dim intWOD As Integer
        Dim datDATUM As Date
        Dim strKeyPrim As String


        '// Lizenzschluessel der Datenbank in Variable "strKeyPrim" legen
        strKeyPrim = Microsoft.VisualBasic.Right(strLCKEY211, 14)

        '//------------------------------------------------------------
        Try
            '// Zuerst alle Daten von der Stempeluhr berücksichtigen
            '//-----------------------------------------------------
            strBUG = "BU-110"
            ' The booking files are listed once, so files arriving later wait for the next run.
            Dim dirImport As New IO.DirectoryInfo(strDIRIMP)
            strBUG = "BU-120"
            Dim dirImportZeit() As IO.FileInfo
            dirImportZeit = dirImport.GetFiles("*.BUC")
            ' The count of .BUC files found is logged together with the folder.
            subPROTOKOLL(dirImportZeit.Count & " Buchungssätze (Zeit) gefunden: " & strDIRIMP)
            strBUG = "BU-130"

            strBUG = "BU-140"
            '//----------------------------------------------------------
            '// Buchungssätze aus allen Textdateien in Datenbank schreiben
            '//----------------------------------------------------------
            With cDB
                ' The five tables must open in order (person, time model, schedule, profile,
                ' booking calendar); if one fails, no booking file is processed or deleted and all
                ' stay in IMPORT.
                If .tPN_OPEN = True Then

                    If .tZM_OPEN = True Then
                        If .tZT_OPEN = True Then
                            If .tPF_OPEN = True Then
                                If .tBUK_OPEN = True Then
                                    For Each TextFile As FileInfo In dirImportZeit
                                        strBUG = "BU-140-001"

                                        strZ = strDIRIMP & "\" & TextFile.Name
                                        ' File name parts split on underscores: part 0 is the
                                        ' clock number, part 1 the date as yyMMdd, part 2 begins
                                        ' with the time as HHmm.
                                        strSPL = TextFile.Name.Split("_")

                                        ' The clock is looked up by its number; if the clock table
                                        ' cannot be opened, tSUNR is cleared so the file's lines
                                        ' are skipped.
                                        If .tSU_OPEN = True Then
                                            '//--> Erstes Array der Datei gesplitted ist die UhrenNr
                                            .tSUNR = strSPL(0)
                                            .tSU_FIND()
                                        Else
                                            .tSUNR = ""
                                            subPROTOKOLL("Stempeluhr fehlt (Zeit): " & strSPL(0))
                                        End If
                                        .tSU_CLOSE()

                                        strBUG = "BU-140-002"
                                        If System.IO.File.Exists(strZ) = True Then
                                            ' Without a clock number the lines are not booked, but
                                            ' the file is still deleted below, so it is not
                                            ' retried.
                                            If .tSUNR <> "" Then
                                                strBUG = "BU-140-003"
                                                Using reader As New System.IO.StreamReader(strZ)
                                                While True
                                                    strPcINH = reader.ReadLine
                                                    If IsNothing(strPcINH) Then
                                                        Exit While
                                                    End If

                                                    strBUG = "BU-140-004"
                                                    ' Each line is decrypted and split on |: field 0
                                                    ' person number, field 1 booking key, field 2 a time
                                                    ' value, field 3 a comment.
                                                    strPcINH = funDECRYP(strPcINH)
                                                    strSPLINH = strPcINH.Split("|")
                                                    ' Mandant and location come from the clock record,
                                                    ' not from the current profile; subAUSFUEHREN
                                                    ' restores the profile's values after this call.
                                                    strMANR = cDB.tSUMANR
                                                    strSTORT = cDB.tSUSTORT
                                                    strPNNR = strSPLINH(0)
                                                    ' Implicit conversion: a non-numeric key throws, the
                                                    ' Catch ends this call, and the current file stays
                                                    ' in IMPORT.
                                                    lngKEY = strSPLINH(1)
                                                    ' Name part yyMMdd is rearranged to dd.MM.20yy for
                                                    ' CDate below, taking the last two, middle two and
                                                    ' first two characters.
                                                    strDATUM = Microsoft.VisualBasic.Right(strSPL(1), 2) & "." & Mid(strSPL(1), 3, 2) & ".20" & Microsoft.VisualBasic.Left(strSPL(1), 2)
                                                    ' The time comes from the file name, so each line of
                                                    ' a file gets the same BPZEIT; e.g. part 1405.BUC
                                                    ' gives 1405.
                                                    strZEIT1 = Microsoft.VisualBasic.Left(strSPL(2), 4)
                                                    strZEIT2 = strSPLINH(2)
                                                    strKOMM = strSPLINH(3)
                                                    strBUG = "BU-140-005"
                                                    strPcMANR = strMANR
                                                    strPcSTORT = strSTORT
                                                    cDB.PersonNumber = strPNNR
                                                    ' CDate follows the current culture, and the day is
                                                    ' also kept as the number yyyyMMdd in lngPcDATUM for
                                                    ' the calendar row.
                                                    datDATUM = CDate(strDATUM)
                                                    lngPcDATUM = Format(datDATUM, "yyyyMMdd")
                                                    ' With Monday as first day, Monday gives 1 and
                                                    ' Sunday 7; this picks the time model's schedule
                                                    ' day.
                                                    intWOD = Microsoft.VisualBasic.Weekday(datDATUM, FirstDayOfWeek.Monday)
                                                    strBUG = "BU-140-006"
                                                    ' The line is booked only if person, time model and
                                                    ' schedule day are all found with non-zero
                                                    ' sequences; otherwise it is dropped without a
                                                    ' protocol entry.
                                                    If .tPN_FIND = True Then
                                                        If .PersonNumber <> "" Then
                                                            .TimeModelNumber = .PersonTimeModelNumber
                                                            If .tZM_FIND = True Then
                                                                If .TimeModelSequence > 0 Then
                                                                    .TimeModelScheduleDay = intWOD
                                                                    If .tZT_FIND = True Then
                                                                        If .TimeModelScheduleModelSequence > 0 Then
                                                                            If .tBUK_FIND = True Then
                                                                                '// noch keine Buchungsdatei für den Tag vorhanden
                                                                                If .BookingCalendarSequence = 0 Then
                                                                                    ' A day without a calendar row gets one. The next
                                                                                    ' number is taken from the profile's PFBUNR, and the
                                                                                    ' counter is raised and saved before the row is
                                                                                    ' written, so the number is not handed out again.
                                                                                    If .tPF_FIND = True Then
                                                                                        strBUG = "BU-140-007"
                                                                                        .BookingCalendarSequence = .ProfileBookingNumber
                                                                                        .ProfileRow("PFBUNR") = .ProfileBookingNumber + 1
                                                                                        .tPF_UPDATE()
                                                                                        '// neue Buchungsdatei anlegen
                                                                                        strBUG = "BU-140-008"
                                                                                        ' The new calendar row copies cost centre,
                                                                                        ' department and the schedule's hours, account and
                                                                                        ' period values; the fields set to 0 start empty for
                                                                                        ' the day.
                                                                                        .BookingCalendarRow = .BookingCalendarTable.NewRow()
                                                                                        .BookingCalendarRow("BKMANR") = strPcMANR
                                                                                        .BookingCalendarRow("BKSTORT") = strPcSTORT
                                                                                        .BookingCalendarRow("BKDATUM") = lngPcDATUM
                                                                                        .BookingCalendarRow("BKPNNR") = .PersonNumber
                                                                                        .BookingCalendarRow("BKLFDNR") = .BookingCalendarSequence
                                                                                        .BookingCalendarRow("BKKST") = .PersonCostCenter
                                                                                        .BookingCalendarRow("BKABTL") = .PersonDepartment
                                                                                        .BookingCalendarRow("BKSNR") = 0
                                                                                        .BookingCalendarRow("BKZTAG") = intWOD
                                                                                        .BookingCalendarRow("BKTAZ") = .TimeModelScheduleDailyHours
                                                                                        .BookingCalendarRow("BKKERNANF") = .TimeModelScheduleAccountStart
                                                                                        .BookingCalendarRow("BKZAANF") = .TimeModelScheduleAccountStart
                                                                                        .BookingCalendarRow("BKKERNEND") = .TimeModelScheduleAccountEnd
                                                                                        .BookingCalendarRow("BKZAEND") = .TimeModelScheduleAccountEnd
                                                                                        .BookingCalendarRow("BKSANF") = 0
                                                                                        .BookingCalendarRow("BKZANF") = 0
                                                                                        .BookingCalendarRow("BKSEND") = 0
                                                                                        .BookingCalendarRow("BKZEND") = 0
                                                                                        .BookingCalendarRow("BKKARANF") = 0
                                                                                        .BookingCalendarRow("BKZKARANF") = .TimeModelScheduleCardStart
                                                                                        .BookingCalendarRow("BKKAREND") = .tZTKAREND
                                                                                        .BookingCalendarRow("BKZKAREND") = 0
                                                                                        .BookingCalendarRow("BKP1TYP") = .TimeModelSchedulePeriod1Type
                                                                                        .BookingCalendarRow("BKP1ANF") = .TimeModelSchedulePeriod1Start
                                                                                        .BookingCalendarRow("BKP1END") = .tZTP1END
                                                                                        .BookingCalendarRow("BKP1GES") = .TimeModelSchedulePeriod1Total
                                                                                        .BookingCalendarRow("BKP2TYP") = .TimeModelSchedulePeriod2Type
                                                                                        .BookingCalendarRow("BKP2ANF") = .TimeModelSchedulePeriod2Start
                                                                                        .BookingCalendarRow("BKP2END") = .tZTP2END
                                                                                        .BookingCalendarRow("BKP2GES") = .TimeModelSchedulePeriod2Total
                                                                                        .BookingCalendarRow("BKP3TYP") = .TimeModelSchedulePeriod3Type
                                                                                        .BookingCalendarRow("BKP3ANF") = .TimeModelSchedulePeriod3Start
                                                                                        .BookingCalendarRow("BKP3END") = .tZTP3END
                                                                                        .BookingCalendarRow("BKP3GES") = .TimeModelSchedulePeriod3Total
                                                                                        strBUG = "BU-140-009"
                                                                                        .BookingCalendarTable.Rows.Add(.BookingCalendarRow)
                                                                                        ' The calendar row is saved before the position
                                                                                        ' insert below, which refers to its sequence number.
                                                                                        .tBUK_UPDATE()

                                                                                    End If
                                                                                End If

                                                                            End If
                                                                            strBUG = "BU-140-010"
                                                                            ' The position row is inserted for the line.
                                                                            ' Sequence, time and key are numbers placed into the
                                                                            ' SQL text as literals; only the fourth value
                                                                            ' travels as a parameter.
                                                                            strPcSQL = "INSERT INTO tblBuchungenPositionen ( BPBULFD, BPZEIT, BPBSKEY, BPGPS ) "
                                                                            strPcSQL = strPcSQL & "SELECT "
                                                                            strPcSQL = strPcSQL & CStr(.BookingCalendarSequence) & " AS F01, "
                                                                            ' CLng drops leading zeros, e.g. 0830 is stored as
                                                                            ' 830.
                                                                            strPcSQL = strPcSQL & CStr(CLng(strZEIT1)) & " AS F02, "
                                                                            strPcSQL = strPcSQL & CStr(lngKEY) & " AS F03, "
                                                                            strPcSQL = strPcSQL & "? AS F04;"
                                                                            strBUG = "BU-140-011"
                                                                            Using cmdBP As New OleDbCommand(strPcSQL, .FileConnection)
                                                                                ' Keys 1250 and 2250 store the line's time field in
                                                                                ' BPGPS, other keys its comment field. OleDb binds
                                                                                ' parameters by position, so the name F04 is not
                                                                                ' matched against the SQL.
                                                                                If lngKEY = 1250 Or lngKEY = 2250 Then
                                                                                    cmdBP.Parameters.AddWithValue("F04", strZEIT2)
                                                                                Else
                                                                                    cmdBP.Parameters.AddWithValue("F04", strKOMM)
                                                                                End If
                                                                                .FileConnection.Open()
                                                                                cmdBP.ExecuteNonQuery()
                                                                                .FileConnection.Close()
                                                                            End Using

                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End While
                                                End Using
                                            End If
                                            strBUG = "BU-140-012"
                                            ' The file is deleted once all its lines have been
                                            ' read, whether or not they were booked.
                                            System.IO.File.Delete(strZ)
                                        End If
                                    Next TextFile

                                End If
                            End If
                        End If
                    End If

                End If

                ' The booking calendar table is closed even when the earlier opens failed.
                .tBUK_CLOSE()
            End With

            '// Jetzt nach Anträgen buchen
            '//==========================================================
            strBUG = "BU-400"
            Dim dirImportUrlaub As New IO.DirectoryInfo(strDIRIMP)
            strBUG = "BU-410"
            ' Same IMPORT folder, listed again for .UAN files after the booking files are done.
            Dim dirImportUrlaubFiles() As IO.FileInfo = dirImport.GetFiles("*.UAN")
            intPcGES = dirImportUrlaubFiles.Count
            subPROTOKOLL(intPcGES & " Urlaubsanträge bearbeiten: " & strDIRIMP)

            strBUG = "BU-420"
            '//----------------------------------------------------------
            '// Buchungssätze aus allen Textdateien in Datenbank schreiben
            '//----------------------------------------------------------
            strBUG = "BU-430"
            With cDB
                ' Leave files are processed only when the leave request table opens; otherwise
                ' they stay in IMPORT.
                If .tUA_OPEN = True Then
                    For Each TextFile As FileInfo In dirImportUrlaubFiles
                        strZ = strDIRIMP & "\" & TextFile.Name
                        ' Name parts split on underscores: part 0 is the clock number and part 1
                        ' the date as yyMMdd.
                        strSPL = TextFile.Name.Split("_")

                        If .tSU_OPEN = True Then
                            '//--> Erstes Array der Datei gesplitted ist die UhrenNr
                            .tSUNR = strSPL(0)
                            .tSU_FIND()
                        Else
                            .tSUNR = ""
                        End If
                        .tSU_CLOSE()

                        If System.IO.File.Exists(strZ) = True Then
                            subPROTOKOLL("Datei öffnen: " & strZ)
                            If .tSUNR <> "" Then
                                subPROTOKOLL("Stempeluhr gefunden (Urlaub): " & .tSUNR)
                                strBUG = "BU-430-1"
                                ' The date is built from name part 1 before the loop, because
                                ' strSPL is reused for the line fields below. 20 is prefixed to
                                ' give yyyyMMdd, which is sliced into dd.MM.yyyy; this needs part
                                ' 1 to be exactly the six date digits.
                                strDATUMN = "20" & strSPL(1)
                                strDATUMN = Microsoft.VisualBasic.Right(strDATUMN, 2) & "." & Mid(strDATUMN, 5, 2) & "." & Microsoft.VisualBasic.Left(strDATUMN, 4)
                                Using reader As New System.IO.StreamReader(strZ)
                                While True
                                    strPcINH = reader.ReadLine
                                    If IsNothing(strPcINH) Then
                                        Exit While
                                    End If
                                    strBUG = "BU-430-2"
                                    strPcINH = funDECRYP(strPcINH)
                                    ' Lines shorter than 30 characters after decryption are logged
                                    ' and skipped.
                                    If Len(strPcINH) < 30 Then
                                        subPROTOKOLL("Datensatz hat falsche Länge: " & strPcINH)
                                    Else
                                        strSPL = strPcINH.Split("|")
                                        ' Field 0 is the request number: empty creates a new row;
                                        ' a number not found also creates a new row; a number
                                        ' found updates that request.
                                        If strSPL(0) = "" Then
                                            strBUG = "BU-430-3"
                                            .LeaveRequestRow = .LeaveRequestTable.NewRow()
                                            bolPcNEW = True
                                        Else
                                            strBUG = "BU-430-4"
                                            .LeaveRequestSequence = strSPL(0)
                                            If .tUA_FIND = True Then
                                                bolPcNEW = False
                                            Else
                                                .LeaveRequestRow = .LeaveRequestTable.NewRow()
                                                bolPcNEW = True
                                            End If
                                        End If

                                        strBUG = "BU-430-5"
                                        ' Mandant and location come from the clock record and are
                                        ' written on both new and existing rows.
                                        .LeaveRequestRow("UAMANR") = .tSUMANR
                                        strBUG = "BU-430-6"
                                        .LeaveRequestRow("UASTORT") = .tSUSTORT
                                        strBUG = "BU-430-7"
                                        .LeaveRequestRow("UAPNNR") = strSPL(1)

                                        ' Field 2 is an action code: 8010 to 8060 set status 1, 2,
                                        ' 3, 4, 8 or 9 and stamp the matching date column with the
                                        ' file's date. Any other code leaves status and dates
                                        ' unchanged.
                                        Select Case CInt(strSPL(2))
                                            Case Is = 8010
                                                strBUG = "BU-430-8"
                                                .LeaveRequestRow("UASTATUS") = 1
                                                .LeaveRequestRow("UAERFDAT") = CDate(strDATUMN)
                                            Case Is = 8020
                                                strBUG = "BU-430-9"
                                                .LeaveRequestRow("UASTATUS") = 2
                                                .LeaveRequestRow("UABEARBDAT") = CDate(strDATUMN)
                                            Case Is = 8030
                                                strBUG = "BU-430-10"
                                                .LeaveRequestRow("UASTATUS") = 3
                                                .LeaveRequestRow("UAGENDAT") = CDate(strDATUMN)
                                            Case Is = 8040
                                                strBUG = "BU-430-11"
                                                .LeaveRequestRow("UASTATUS") = 4
                                                .LeaveRequestRow("UAABGELDAT") = CDate(strDATUMN)
                                            Case Is = 8050
                                                strBUG = "BU-430-12"
                                                .LeaveRequestRow("UASTATUS") = 8
                                                .LeaveRequestRow("UABESCHDAT") = CDate(strDATUMN)
                                            Case Is = 8060
                                                strBUG = "BU-430-13"
                                                .LeaveRequestRow("UASTATUS") = 9
                                                .LeaveRequestRow("UALOESCH") = CDate(strDATUMN)
                                        End Select

                                        strBUG = "BU-430-14"
                                        ' Fields 3 and 4 are the start and end dates, read with
                                        ' the current culture's date format.
                                        .LeaveRequestRow("UAVONDAT") = CDate(strSPL(3))
                                        strBUG = "BU-430-15"
                                        .LeaveRequestRow("UABISDAT") = CDate(strSPL(4))
                                        strBUG = "BU-430-16"
                                        ' CByte throws for values outside 0 to 255, which ends
                                        ' this call in the Catch with the file still in IMPORT.
                                        .LeaveRequestRow("UAVONTYP") = CByte(strSPL(5))
                                        strBUG = "BU-430-17"
                                        .LeaveRequestRow("UABISTYP") = CByte(strSPL(6))
                                        strBUG = "BU-430-18"
                                        .LeaveRequestRow("UABEMERK") = strSPL(7)
                                        strBUG = "BU-430-19"
                                        .LeaveRequestRow("UAURLTYP") = CByte(strSPL(8))
                                        strBUG = "BU-430-20"
                                        ' Only new rows are added to the table; found rows are
                                        ' already in it and are changed in place.
                                        If bolPcNEW = True Then
                                            .LeaveRequestTable.Rows.Add(.LeaveRequestRow)
                                        End If

                                        strBUG = "BU-430-21"
                                        subPROTOKOLL("Urlaubsantrag erstellt/geändert")
                                        ' Each line is saved on its own, so lines already
                                        ' processed stay saved if a later line throws.
                                        .tUA_UPDATE()
                                    End If
                                End While
                                End Using
                            Else
                                subPROTOKOLL("Stempeluhr nicht gefunden: " & .tSUNR)
                            End If
                            ' The file is deleted even when its clock was not found, so it is not
                            ' processed again.
                            System.IO.File.Delete(strZ)
                        Else
                            subPROTOKOLL("Datei nicht gefunden: " & strZ)
                        End If
                    Next TextFile
                End If


            End With

        Catch ex As Exception
            ' Step code and the tail of the stack trace are shown and logged; the caller continues
            ' with the export for the current profile.
            strMELD = "QUISY Time / Fehler beim Buchen (" & strBUG & "): " & ex.Message & vbNewLine & "Grund: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbNewLine & "Quelle: " & ex.Source
            MessageBox.Show(strMELD)
            strTXT = Now & " - " & strMELD
            subPROTOKOLL(strTXT)
        End Try
    End Sub

    ''' <summary>
    ''' Requests shutdown; Timer1_Tick carries it out on its next tick, or after the current
    ''' exchange run if that run has stopped Timer1.
    ''' </summary>
    Private Sub butENDE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butENDE.Click
        bolENDE = True
        subPROTOKOLL("Schaltfläche <beenden> geklickt")
    End Sub

    ''' <summary>
    ''' Only on a Windows shutdown is closing allowed through and the application ended; for other
    ''' close reasons this handler changes nothing.
    ''' </summary>
    Private Sub frmMAIN_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.WindowsShutDown Then
            e.Cancel = False
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' After startup, minimizing hides the window and its taskbar button and shows the tray icon
    ''' instead.
    ''' </summary>
    Private Sub frmMAIN_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If bolSTART = False And WindowState = FormWindowState.Minimized Then
            NotifyIcon1.Visible = True
            Hide()
            Me.ShowInTaskbar = False
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the tray icon shows the window again, restores it from minimized and puts it
    ''' back in the taskbar.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
    End Sub
    ''' <summary>
    ''' Returns the text after the last space of a line, or an empty string when the line ends with
    ''' a dot. Example: a b c has its last space at position 4, so Mid returns c. A line without a
    ''' space gives position 0 and returns the whole line.
    ''' </summary>
    Function ParseLine(ByVal line As String) As String
        If Not line.EndsWith(".") Then
            Dim i As Integer = InStrRev(line, " ")
            ParseLine = Mid(line, i + 1, Len(line) - i)
        Else
            ParseLine = ""
        End If
    End Function
End Class
