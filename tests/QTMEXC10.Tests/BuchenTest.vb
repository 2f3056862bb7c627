''' <summary>
''' Runs the program end to end for time-clock imports. Each test builds a fresh setup with master
''' data and persons, drops clock files into an import or network folder, and starts the main form.
''' It then checks the database tables, the protocol and which files remain. The assertions follow
''' funSTART directly, so the start alone is expected to run one exchange; the leave-request test
''' triggers a second run by hand. Every test ends the form in a Finally block, so a failed
''' assertion still closes the program before the next test in the same xUnit collection runs.
''' </summary>
<Collection("Programm")>
Public Class BuchenTest

    <Fact>
    Public Sub Zeitbuchung_legtTageskopfUndPositionenAn()
        subAUFBAU()
        subSTAMMDATEN()
        subPERSON("P1", "Mueller", "Anna")
        ' Two lines for the same person and day: the second must attach to the head the first one
        ' created rather than start a new one, so exactly one head row is expected.
        Dim strDATEI As String = funUHRDATEI(strIMPORT, "U1_261214_0815.BUC", "P1|1100|0815|Tor1|", "P1|1250|GPS12|x|")
        Dim frm As frmMAIN = funSTART()
        Try
            Dim dtKOPF As DataTable = funSQL(strFIL, "SELECT * FROM tblBuchungenKopfdaten")
            Assert.Equal(1, dtKOPF.Rows.Count)
            ' The head's date key is the yyMMdd part of the file name widened to eight digits.
            Assert.Equal(20261214, CInt(dtKOPF.Rows(0)("BKDATUM")))
            ' BKLFDNR 100 here and PFBUNR 101 afterwards show that the head draws one number from
            ' the parameter counter. Both positions reuse it rather than drawing their own.
            Assert.Equal(100, CInt(dtKOPF.Rows(0)("BKLFDNR")))
            Assert.Equal(1, CInt(dtKOPF.Rows(0)("BKZTAG")))
            Assert.Equal(700, CInt(dtKOPF.Rows(0)("BKKERNANF")))
            Assert.Equal(8.0, CDbl(dtKOPF.Rows(0)("BKTAZ")))
            ' die zweite Zeile findet den Tageskopf der ersten
            Assert.Equal(1600, cDB.BookingCalendarAccountEnd)
            Assert.Equal(101, CInt(funSQL(strFIL, "SELECT PFBUNR FROM tblParameter").Rows(0)(0)))
            ' Ordered by BPBSKEY, so row 0 is the line with 1100 in its second field; its time
            ' 0815 is expected as the number 815 in BPZEIT.
            Dim dtPOS As DataTable = funSQL(strFIL, "SELECT BPBULFD, BPZEIT, BPBSKEY, BPGPS FROM tblBuchungenPositionen ORDER BY BPBSKEY")
            Assert.Equal(2, dtPOS.Rows.Count)
            Assert.Equal({100L, 815L, 1100L}, {CLng(dtPOS.Rows(0)(0)), CLng(dtPOS.Rows(0)(1)), CLng(dtPOS.Rows(0)(2))})
            Assert.Equal("Tor1", dtPOS.Rows(0)("BPGPS"))
            Assert.Equal("GPS12", dtPOS.Rows(1)("BPGPS"))
            ' The booked file is removed from the import folder, so the same file cannot be booked
            ' again on the next run.
            Assert.False(File.Exists(strDATEI))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub PersonOhneZeitmodell_wirdNichtMitDemModellDesVorgaengersGebucht()
        subAUFBAU()
        subSTAMMDATEN()
        subPERSON("P1", "Mueller", "Anna")
        ' P2 gets a time model number that has no master record. The assertions require that P2 is
        ' skipped entirely instead of being booked with the time model still loaded for P1.
        subPERSON("P2", "Schmidt", "Bernd", "FEHLT")
        funUHRDATEI(strIMPORT, "U1_261214_0815.BUC", "P1|1100|0815|a|", "P2|1100|0815|b|")
        Dim frm As frmMAIN = funSTART()
        Try
            Dim dtKOPF As DataTable = funSQL(strFIL, "SELECT BKPNNR FROM tblBuchungenKopfdaten")
            Assert.Equal({"P1"}, dtKOPF.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub UnbekannteUhr_wirdProtokolliertUndGeloescht()
        subAUFBAU()
        subSTAMMDATEN()
        subPERSON("P1", "Mueller", "Anna")
        ' X9 is not a clock in the master data. Both its booking file and its leave-request file
        ' must be deleted without writing rows, and the protocol must name the missing clock.
        Dim strBUC As String = funUHRDATEI(strIMPORT, "X9_261214_0815.BUC", "P1|1100|0815|a|")
        Dim strUAN As String = funUHRDATEI(strIMPORT, "X9_261214_1.UAN", "|P1|8010|01.02.2027|05.02.2027|1|1|Urlaub|1|")
        Dim frm As frmMAIN = funSTART()
        Try
            Assert.False(File.Exists(strBUC))
            Assert.False(File.Exists(strUAN))
            Assert.Contains("Stempeluhr nicht gefunden", funPROTOKOLL())
            Assert.Equal(0, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
            Assert.Equal(0, funSQL(strFIL, "SELECT * FROM tblUrlaubsantrag").Rows.Count)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Urlaubsantrag_neuDannStatusaenderungDesselbenAntrags()
        subAUFBAU()
        subSTAMMDATEN()
        subPERSON("P1", "Mueller", "Anna")
        ' The second line is too short to be a request record, so it must be logged with the
        ' length error while the valid first line still creates a request.
        funUHRDATEI(strIMPORT, "U1_261214_1.UAN", "|P1|8010|01.02.2027|05.02.2027|1|1|Urlaub|1|", "kurz")
        Dim frm As frmMAIN = funSTART()
        Try
            Dim dtUA As DataTable = funSQL(strFIL, "SELECT * FROM tblUrlaubsantrag")
            Assert.Equal(1, dtUA.Rows.Count)
            Assert.Equal(1, CInt(dtUA.Rows(0)("UASTATUS")))
            ' UAERFDAT is taken from the date part of the file name, not from the dates inside the
            ' line.
            Assert.Equal(#12/14/2026#, CDate(dtUA.Rows(0)("UAERFDAT")))
            Assert.Equal(#2/5/2027#, CDate(dtUA.Rows(0)("UABISDAT")))
            Assert.Contains("falsche Laenge", funPROTOKOLL())
            Dim lngNR As Long = CLng(dtUA.Rows(0)("UALFDNR"))
            ' A line that starts with an existing UALFDNR updates that request instead of
            ' inserting a new one. The status moves from 1 to 3, and UAGENDAT comes from the
            ' second file's name.
            funUHRDATEI(strIMPORT, "U1_261215_2.UAN", lngNR & "|P1|8030|01.02.2027|05.02.2027|1|1|Urlaub|1|")
            ' The timer is switched off so that only the direct call below runs the exchange while
            ' the test checks its result.
            frm.tmrEXCHANGE.Enabled = False
            funAUFRUF(frm, "subAUSFUEHREN")
            dtUA = funSQL(strFIL, "SELECT * FROM tblUrlaubsantrag")
            Assert.Equal(1, dtUA.Rows.Count)
            Assert.Equal(3, CInt(dtUA.Rows(0)("UASTATUS")))
            Assert.Equal(#12/15/2026#, CDate(dtUA.Rows(0)("UAGENDAT")))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub DateienAusDemNetzwerkordner_werdenGeholtUndGebucht()
        subAUFBAU()
        subSTAMMDATEN(strNETZ)
        subPERSON("P1", "Mueller", "Anna")
        ' The file is placed in the network folder instead of the import folder. It must be
        ' fetched and removed there, while ANDERE.TXT, which is not a clock file, stays untouched.
        Dim strDATEI As String = funUHRDATEI(strNETZ, "U1_261214_0815.BUC", "P1|1100|0815|a|")
        File.WriteAllText(Path.Combine(strNETZ, "ANDERE.TXT"), "bleibt")
        Dim frm As frmMAIN = funSTART()
        Try
            Assert.False(File.Exists(strDATEI))
            Assert.True(File.Exists(Path.Combine(strNETZ, "ANDERE.TXT")))
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub ZweiProfile_exportierenNachDemBuchenMitDenEigenenDaten()
        subAUFBAU()
        subSTAMMDATEN(strNETZ)
        subPERSON("P1", "Mueller", "Anna")
        ' zweites Profil: Mandant 2 über FTP (127.0.0.1:2121, von .ci/run gestartet) mit der Typ-2-Uhr U2
        subSERVERORDNER(strFTP)
        funSQL(strFIL, "INSERT INTO tblParameter (PFMANR, PFSTORT, PFBUNR, PFPENR, PFFTPADR, PFFTPUSR, PFFTPPWD, PFFTPSTO) VALUES ('2', '1', 500, 0, '127.0.0.1:2121', 'qtm', 'geheim', '')")
        funSQL(strFIL, "INSERT INTO tblStempeluhr (SUNR, SUMANR, SUSTORT, SUDEAKTIV, SUTRANSTYP) VALUES ('U2', '2', '1', 0, 2)")
        funSQL(strFIL, "INSERT INTO tblPersonal (PNMANR, PNSTORT, PNNR, PNID, PNAKTIV, PNNACH) VALUES ('2', '1', 'Q1', 2, 1, 'Weber')")
        ' Each mandant gets its own order and its own open request. The export check below tells
        ' the two apart by the order number A1 or A2.
        For Each strMANR As String In {"1", "2"}
            funSQL(strFIL, "INSERT INTO tblAuftrag (AUMANR, AUSTORT, AUNR, AUBEZ) VALUES (?, '1', ?, 'Montage')", strMANR, "A" & strMANR)
            funSQL(strFIL, "INSERT INTO tblUrlaubsantrag (UAMANR, UASTORT, UAPNNR, UASTATUS, UAVONDAT, UAVONTYP, UABISDAT, UABISTYP, UAURLTYP) VALUES (?, '1', 'P1', 1, ?, 1, ?, 1, 1)", strMANR, #2/1/2027#, #2/5/2027#)
        Next
        funUHRDATEI(strIMPORT, "U2_261214_0815.BUC", "Q1|1100|0815|a|")
        Dim frm As frmMAIN = funSTART()
        Try
            Dim strTAG As String = Format(Today, "yyMMdd")
            ' Profile one exports for clock U1 to the network folder, and profile two exports for
            ' clock U2 to QTIN below the FTP root. Each folder must hold exactly today's three
            ' files and only its own mandant's order.
            For Each objZIEL As Object() In {New Object() {strNETZ, "U1", "A1"}, New Object() {Path.Combine(strFTP, "QTIN"), "U2", "A2"}}
                Dim strDATEIEN() As String = Directory.GetFiles(CStr(objZIEL(0))).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
                Assert.Equal({".ADR", ".AUF", ".UAS"}.Select(Function(e) objZIEL(1) & "_" & strTAG & e).ToArray, strDATEIEN)
                Assert.Equal({objZIEL(2) & "|Montage|"}, funZEILEN(Path.Combine(CStr(objZIEL(0)), objZIEL(1) & "_" & strTAG & ".AUF")))
            Next
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
