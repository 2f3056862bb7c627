' SFTP-Server: Debians sshd auf 127.0.0.1:22 (von .ci/run gestartet), Benutzer qtmsftp, internal-sftp
<Collection("Programm")>
Public Class SftpTest

    Private ReadOnly strSFTP As String = "/tmp/QTMEXC10_SFTP"

    Private Sub subSFTPPROFIL(intTRANSTYP As Integer)
        subAUFBAU()
        subSTAMMDATEN(intTRANSTYP:=intTRANSTYP)
        funSQL(strFIL, "UPDATE tblParameter SET PFFTPADR = '127.0.0.1', PFFTPUSR = 'qtmsftp', PFFTPPWD = 'geheim', PFFTPSTO = ?, PFSFTP = 1", strSFTP)
        subPERSON("P1", "Mueller", "Anna")
        For Each strORDNER As String In {"QTOUT", "QTIN"}
            If Directory.Exists(Path.Combine(strSFTP, strORDNER)) Then Directory.Delete(Path.Combine(strSFTP, strORDNER), True)
            Directory.CreateDirectory(Path.Combine(strSFTP, strORDNER))
        Next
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
            Assert.False(File.Exists(Path.Combine(strSFTP, "QTIN", "schreiben.txt")))
            Assert.Empty(Directory.GetFiles(Path.Combine(strPROG, "EXPORT"), "*ADR"))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
