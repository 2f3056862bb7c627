' Builds a fresh test environment for the program and starts frmMAIN directly. The environment
' consists of emptied folders, SQLite databases created from schema scripts, CONFIG.XML and reset
' module state. Tests seed and query the databases with funSQL and let the form's timers run until
' a condition holds with funWARTEN. They reach private members and close message boxes with
' funFELD, funAUFRUF and funMELDUNGEN. modUHRDATEIEN writes and reads encrypted clock files in the
' IMPORT folder, and subAUFBAU must run before funSTART.
Imports System.Reflection
Imports Mono.Data.Sqlite

' Testumgebung: Programmordner (Application.StartupPath des Testprozesses), Datenbanken aus den
' Schema-Skripten, CONFIG.XML; Start von frmMAIN hinter der Lizenzprüfung.
Public Module modTESTUMGEBUNG

    ''' <summary>
    ''' Program files such as the local databases and the protocol go into the folder of the test
    ''' binaries, so all tests share that folder.
    ''' </summary>
    Public ReadOnly strPROG As String = Application.StartupPath
    Public ReadOnly strDATEN As String = Path.Combine(Path.GetTempPath, "QTMEXC10_TEST")
    Public ReadOnly strNETZ As String = Path.Combine(Path.GetTempPath, "QTMEXC10_NETZ")
    ' Wurzel des FTP-Testservers (127.0.0.1:2121, von .ci/run gestartet)
    Public ReadOnly strFTP As String = "/tmp/QTMEXC10_FTP"

    Public ReadOnly Property strFIL As String
        Get
            Return Path.Combine(strDATEN, "QTMFIL10.accdb")
        End Get
    End Property

    ' Legt alle Dateien neu an und setzt den Zustand des Programms zurück
    Public Sub subAUFBAU(Optional intINTERVAL As Integer = 1)
        ' Deleting and recreating each folder leaves it empty, so files from a previous test
        ' cannot be imported again.
        For Each strORDNER As String In {strDATEN, strNETZ, Path.Combine(strPROG, "IMPORT"), Path.Combine(strPROG, "EXPORT")}
            If Directory.Exists(strORDNER) Then Directory.Delete(strORDNER, True)
            Directory.CreateDirectory(strORDNER)
        Next
        For Each strDATEI As String In {"PROT_EXCHANGE.TXT", "EXCAKTIV.TXT", "QTMLOC10.accdb", "QTMMES10.accdb", "QTMTMP10.accdb", "QSTXST10.EXE", "QSTXST10.LOG"}
            ' File.Delete does nothing for a missing file, so a first run works. Because
            ' QSTXST10.EXE is removed here, a test that needs it must write its own.
            File.Delete(Path.Combine(strPROG, strDATEI))
        Next
        ' Opening a connection to a missing path creates the database file, and the schema script
        ' then builds its tables.
        subSCHEMA(strFIL, "QTMFIL10.sql")
        For Each strDB As String In {"QTMLOC10", "QTMMES10", "QTMTMP10"}
            subSCHEMA(Path.Combine(strPROG, strDB & ".accdb"), strDB & ".sql")
        Next
        ' Datenbank points at the temporary data folder that holds QTMFIL10.accdb, and Interval
        ' comes from the parameter, 1 by default.
        File.WriteAllText(Path.Combine(strPROG, "CONFIG.XML"), "<CONFIG Datenbank=""" & strDATEN & """ Interval=""" & intINTERVAL & """ />")
        ' Hinter der Lizenz: den Wert, den sevLockInit aus der Schlüsseldatei füllen würde
        strLCKEY211 = "TESTSCHLUESSEL" & "pw"
        ' Module state survives between tests in one process, so it is reset here: a new cDB, the
        ' run counter at zero and strBUG empty.
        cDB = New Database
        intPRGCOUNT = 0
        strBUG = ""
    End Sub

    Private Sub subSCHEMA(strDB As String, strSKRIPT As String)
        Using con As New SqliteConnection("Data Source=" & strDB & ";Version=3")
            con.Open()
            Using cmd As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strSKRIPT)), con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' SQL mit Parametern ? in der Reihenfolge der Werte
    Public Function funSQL(strDB As String, strSQL As String, ParamArray objWERTE() As Object) As DataTable
        Using con As New SqliteConnection("Data Source=" & strDB & ";Version=3")
            con.Open()
            Using cmd As New SqliteCommand(strSQL, con)
                ' Values are added without names and so bind by position. INSERT statements also
                ' pass through here and simply return an empty table.
                For Each objWERT As Object In objWERTE
                    cmd.Parameters.Add(New SqliteParameter With {.Value = objWERT})
                Next
                Dim dt As New DataTable
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    dt.Load(rdr)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ' Leert die Ordner QTOUT und QTIN eines Testservers
    Public Sub subSERVERORDNER(strWURZEL As String)
        For Each strORDNER As String In {"QTOUT", "QTIN"}
            If Directory.Exists(Path.Combine(strWURZEL, strORDNER)) Then Directory.Delete(Path.Combine(strWURZEL, strORDNER), True)
            Directory.CreateDirectory(Path.Combine(strWURZEL, strORDNER))
        Next
    End Sub

    Public Function funPROTOKOLL() As String
        Return File.ReadAllText(Path.Combine(strPROG, "PROT_EXCHANGE.TXT"))
    End Function

    ' Profil, Zeitmodell und Stempeluhr für Mandant 1, Standort 1
    Public Sub subSTAMMDATEN(Optional strEXPATH As String = Nothing, Optional intTRANSTYP As Integer = 1)
        funSQL(strFIL, "INSERT INTO tblParameter (PFMANR, PFSTORT, PFBUNR, PFPENR, PFEXPATH) VALUES ('1', '1', 100, 0, ?)", strEXPATH)
        funSQL(strFIL, "INSERT INTO tblZeitmodell (ZMMANR, ZMSTORT, ZMNR, ZMLFDNR, ZMBEZ) VALUES ('1', '1', 'Z1', 7, 'Normal')")
        For intTAG As Integer = 1 To 7
            ' Inserts one row per weekday 1 to 7, with ZTLFDNR set to 70 plus the day, so day 3
            ' gets 73.
            funSQL(strFIL, "INSERT INTO tblZeitmodellTag (ZTZMLFD, ZTTAG, ZTLFDNR, ZTAZ, ZTAANF, ZTAEND, ZTKARANF, ZTKAREND) VALUES (7, ?, ?, 8, 700, 1600, 730, 1530)", intTAG, 70 + intTAG)
        Next
        funSQL(strFIL, "INSERT INTO tblStempeluhr (SUNR, SUMANR, SUSTORT, SUBEZ, SUDEAKTIV, SUTRANSTYP) VALUES ('U1', '1', '1', 'Uhr 1', 0, ?)", intTRANSTYP)
    End Sub

    Public Sub subPERSON(strNR As String, strNACH As String, strVOR As String, Optional strZMNR As String = "Z1", Optional bolAKTIV As Boolean = True)
        funSQL(strFIL, "INSERT INTO tblPersonal (PNMANR, PNSTORT, PNNR, PNID, PNAKTIV, PNNACH, PNVOR, PNZMNR, PNABTL, PNRESTURL, PNZKSALDO) VALUES ('1', '1', ?, 1, ?, ?, ?, ?, 'A1', 12.5, 3.25)", strNR, bolAKTIV, strNACH, strVOR, strZMNR)
    End Sub

    Public Function funSTART() As frmMAIN
        Dim frm As New frmMAIN
        frm.Show()
        Return frm
    End Function

    Public Sub subENDE(frm As frmMAIN)
        ' Tests in which the program ends itself have already disposed the form, so nothing is
        ' left to do.
        If frm.IsDisposed Then Exit Sub
        ' Both timers are stopped first, so no tick runs against a form that is being disposed.
        frm.tmrEXCHANGE.Enabled = False
        frm.Timer1.Enabled = False
        frm.Dispose()
    End Sub

    ' Lässt die Timer des Programms laufen, bis die Bedingung gilt oder die Zeit um ist
    Public Function funWARTEN(funBEDINGUNG As Func(Of Boolean), intSEKUNDEN As Integer) As Boolean
        Dim datENDE As Date = Now.AddSeconds(intSEKUNDEN)
        ' Application.DoEvents processes pending messages, so the form's Windows Forms timers tick
        ' on this thread. A 5-second wait gives roughly 250 polls of 20 ms.
        Do Until funBEDINGUNG() OrElse Now > datENDE
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' Checks once more, so a condition met right at the deadline still counts.
        Return funBEDINGUNG()
    End Function

    ' Schließt jede MessageBox, die während der Aktion erscheint, und gibt ihre Texte zurück
    Public Function funMELDUNGEN(subAKTION As Action) As List(Of String)
        Dim lstTEXTE As New List(Of String)
        ' The timer can only tick while messages are processed, for example inside the modal loop
        ' of a message box that the action opens.
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     ' Each message box window is found by its type name
                                     ' MessageBoxForm, and its text is read from the field
                                     ' msgbox_text. ToArray copies the matches because closing a
                                     ' form changes OpenForms.
                                     For Each frmM As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible).ToArray
                                         lstTEXTE.Add(CStr(funFELD(frmM, "msgbox_text")))
                                         frmM.Close()
                                     Next
                                 End Sub
            tmr.Start()
            subAKTION()
        End Using
        Return lstTEXTE
    End Function

    Public Function funFELD(obj As Object, strNAME As String) As Object
        ' A name that matches no field makes GetField return Nothing, and the call then fails with
        ' a NullReferenceException.
        Return obj.GetType.GetField(strNAME, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(obj)
    End Function

    Public Function funAUFRUF(obj As Object, strNAME As String, ParamArray objARGS() As Object) As Object
        ' Uses the same lookup for methods. An exception thrown by the invoked method arrives
        ' wrapped in a TargetInvocationException.
        Return obj.GetType.GetMethod(strNAME, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(obj, objARGS)
    End Function

End Module

Public Module modUHRDATEIEN

    ' Schreibt eine Uhrdatei mit verschlüsselten Zeilen (funENCRYP) in den Ordner
    Public Function funUHRDATEI(strORDNER As String, strNAME As String, ParamArray strZEILEN() As String) As String
        Dim strDATEI As String = Path.Combine(strORDNER, strNAME)
        ' Each line is encrypted on its own, so funZEILEN can decrypt the file line by line.
        File.WriteAllLines(strDATEI, strZEILEN.Select(Function(z) funENCRYP(z)))
        Return strDATEI
    End Function

    ' Liest eine Uhrdatei entschlüsselt (funDECRYP)
    Public Function funZEILEN(strDATEI As String) As String()
        Return File.ReadAllLines(strDATEI).Select(Function(z) funDECRYP(z)).ToArray
    End Function

    Public ReadOnly Property strIMPORT As String
        Get
            Return Path.Combine(strPROG, "IMPORT")
        End Get
    End Property

End Module
