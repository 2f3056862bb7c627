' FTP-Server auf 127.0.0.1:2121 (python3-pyftpdlib, von .ci/run gestartet), Benutzer qtm, Wurzel /tmp/QTMEXC10_FTP
<Collection("Programm")>
Public Class FtpTest

    ''' <summary>
    ''' Prepares a plain FTP profile with PFSFTP 0 and an empty store path, one person, and the
    ''' server folders QTOUT and QTIN. intTRANSTYP sets the transfer type of the clock created with
    ''' the master data; the import test passes 1 and the export test 2.
    ''' </summary>
    Private Sub subFTPPROFIL(intTRANSTYP As Integer)
        subAUFBAU()
        subSTAMMDATEN(intTRANSTYP:=intTRANSTYP)
        funSQL(strFIL, "UPDATE tblParameter SET PFFTPADR = '127.0.0.1:2121', PFFTPUSR = 'qtm', PFFTPPWD = 'geheim', PFFTPSTO = '', PFSFTP = 0")
        subPERSON("P1", "Mueller", "Anna")
        subSERVERORDNER(strFTP)
    End Sub

    <Fact>
    Public Sub FtpImport_holtBucUndUanAusQTOUTUndLoeschtSie()
        subFTPPROFIL(1)
        funUHRDATEI(Path.Combine(strFTP, "QTOUT"), "U1_261214_0815.BUC", "P1|1100|0815|a|")
        funUHRDATEI(Path.Combine(strFTP, "QTOUT"), "U1_261214_1.UAN", "|P1|8010|01.02.2027|05.02.2027|1|1|Urlaub|1|")
        ' A file that is not a clock file must survive on the server while the .BUC and .UAN files
        ' are fetched and deleted.
        File.WriteAllText(Path.Combine(strFTP, "QTOUT", "ANDERE.TXT"), "bleibt")
        Dim frm As frmMAIN = funSTART()
        Try
            Assert.Equal({"ANDERE.TXT"}, Directory.GetFiles(Path.Combine(strFTP, "QTOUT")).Select(Function(f) Path.GetFileName(f)).ToArray)
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblUrlaubsantrag").Rows.Count)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub FtpExport_PersonalAuftraegeUndUrlaubsantraegeJederTyp2UhrKommenInQTIN()
        ' With transfer type 2, both U1 and the added U2 must get their person, order and request
        ' files in QTIN, and the local EXPORT folder must be empty afterwards.
        subFTPPROFIL(2)
        funSQL(strFIL, "INSERT INTO tblStempeluhr (SUNR, SUMANR, SUSTORT, SUDEAKTIV, SUTRANSTYP) VALUES ('U2', '1', '1', 0, 2)")
        funSQL(strFIL, "INSERT INTO tblAuftrag (AUMANR, AUSTORT, AUNR, AUBEZ) VALUES ('1', '1', 'A1', 'Montage')")
        funSQL(strFIL, "INSERT INTO tblUrlaubsantrag (UAMANR, UASTORT, UAPNNR, UASTATUS, UAVONDAT, UAVONTYP, UABISDAT, UABISTYP, UAURLTYP) VALUES ('1', '1', 'P1', 1, ?, 1, ?, 1, 1)", #2/1/2027#, #2/5/2027#)
        Dim frm As frmMAIN = funSTART()
        Try
            For Each strUHR As String In {"U1", "U2"}
                Dim strQTIN As String = Path.Combine(strFTP, "QTIN", strUHR & "_" & Format(Today, "yyMMdd"))
                Assert.Equal({"P1|Mueller|Anna|12,5|3,25|0|"}, funZEILEN(strQTIN & ".ADR"))
                Assert.Equal({"A1|Montage|"}, funZEILEN(strQTIN & ".AUF"))
                Assert.StartsWith("P1|1|01.02.2027|1|05.02.2027|", funZEILEN(strQTIN & ".UAS").Single)
            Next
            Assert.Empty(Directory.GetFiles(Path.Combine(strPROG, "EXPORT")))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
