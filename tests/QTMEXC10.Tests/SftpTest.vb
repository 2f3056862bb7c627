' SFTP-Server: Debians sshd auf 127.0.0.1:22 (von .ci/run gestartet), Benutzer qtmsftp, internal-sftp
<Collection("Programm")>
Public Class SftpTest

    ''' <summary>
    ''' Root of the SFTP user's files. The same path is stored as PFFTPSTO, so QTOUT and QTIN are
    ''' reached below it.
    ''' </summary>
    Private ReadOnly strSFTP As String = "/tmp/QTMEXC10_SFTP"

    ' Fingerabdruck des Host-Schlüssels des Testservers, wie WinSCP ihn schreibt: "ssh-ed25519 255 <SHA-256, Base64>"
    Private Function funFINGERABDRUCK() As String
        ' The second space-separated field of the public key line is the Base64 key blob. Its
        ' decoded bytes are hashed with SHA-256 and re-encoded in Base64, with the trailing
        ' padding removed.
        Dim strSCHLUESSEL As String = File.ReadAllText("/etc/ssh/ssh_host_ed25519_key.pub").Split(" "c)(1)
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return "ssh-ed25519 255 " & Convert.ToBase64String(sha.ComputeHash(Convert.FromBase64String(strSCHLUESSEL))).TrimEnd("="c)
        End Using
    End Function

    Private Sub subSFTPPROFIL(intTRANSTYP As Integer, Optional bolFINGERABDRUCK As Boolean = True)
        subAUFBAU()
        subSTAMMDATEN(intTRANSTYP:=intTRANSTYP)
        ' PFSFTP 1 selects SFTP, and the store path points at the root above. PFFTPFPT holds the
        ' host-key fingerprint, or an empty value when bolFINGERABDRUCK is False.
        funSQL(strFIL, "UPDATE tblParameter SET PFFTPADR = '127.0.0.1', PFFTPUSR = 'qtmsftp', PFFTPPWD = 'geheim', PFFTPSTO = ?, PFSFTP = 1, PFFTPFPT = ?", strSFTP, If(bolFINGERABDRUCK, funFINGERABDRUCK(), ""))
        subPERSON("P1", "Mueller", "Anna")
        subSERVERORDNER(strSFTP)
        ' Der SFTP-Benutzer muss in beiden Ordnern schreiben und löschen dürfen
        Process.Start("chmod", "777 " & Path.Combine(strSFTP, "QTOUT") & " " & Path.Combine(strSFTP, "QTIN")).WaitForExit()
    End Sub

    <Fact>
    Public Sub SftpImport_holtQTOUTUndEntferntDieDateien()
        subSFTPPROFIL(1)
        funUHRDATEI(Path.Combine(strSFTP, "QTOUT"), "U1_261214_0815.BUC", "P1|1100|0815|a|")
        funUHRDATEI(Path.Combine(strSFTP, "QTOUT"), "U1_261214_1.UAN", "|P1|8010|01.02.2027|05.02.2027|1|1|Urlaub|1|")
        Dim frm As frmMAIN = funSTART()
        Try
            ' Here QTOUT holds only clock files, so it must be empty once both files are fetched.
            Assert.Empty(Directory.GetFiles(Path.Combine(strSFTP, "QTOUT")))
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
            Assert.Equal(1, funSQL(strFIL, "SELECT * FROM tblUrlaubsantrag").Rows.Count)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub SftpExport_PersonaldatenEinerTyp2UhrKommenAlsAdrInQTIN()
        subSFTPPROFIL(2)
        Dim frm As frmMAIN = funSTART()
        Try
            Dim strADR As String = Path.Combine(strSFTP, "QTIN", "U1_" & Format(Today, "yyMMdd") & ".ADR")
            Assert.Equal({"P1|Mueller|Anna|12,5|3,25|0|"}, funZEILEN(strADR))
            ' No schreiben.txt may be left in QTIN, and no ADR file may remain in the local EXPORT
            ' folder after the export.
            Assert.False(File.Exists(Path.Combine(strSFTP, "QTIN", "schreiben.txt")))
            Assert.Empty(Directory.GetFiles(Path.Combine(strPROG, "EXPORT"), "*ADR"))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub SftpOhneFingerabdruck_verbindetNichtUndMeldetDenFehler()
        ' Without a fingerprint the connection must be refused. The clock file stays in QTOUT,
        ' QTIN stays empty, and both the import and the export must report an SFTP error.
        subSFTPPROFIL(2, False)
        funUHRDATEI(Path.Combine(strSFTP, "QTOUT"), "U1_261214_0815.BUC", "P1|1100|0815|a|")
        Dim frm As frmMAIN = Nothing
        ' funSTART runs inside funMELDUNGEN so the error messages of the first exchange are
        ' captured. frm starts as Nothing and is assigned inside the delegate so that subENDE
        ' receives the form.
        Dim lstMELD As List(Of String) = funMELDUNGEN(Sub() frm = funSTART())
        Try
            Assert.Single(Directory.GetFiles(Path.Combine(strSFTP, "QTOUT")))
            Assert.Empty(Directory.GetFiles(Path.Combine(strSFTP, "QTIN")))
            Assert.Contains(lstMELD, Function(m) m.Contains("Fehler beim Import SFTP"))
            Assert.Contains(lstMELD, Function(m) m.Contains("Fehler Export SFTP"))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
