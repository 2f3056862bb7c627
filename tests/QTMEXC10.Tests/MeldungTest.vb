' SMTP-Testserver: Debians python3 -m smtpd (DebuggingServer) auf 127.0.0.1:25, von .ci/run gestartet;
' er schreibt jede Mail nach /tmp/QTMEXC10_SMTP.log
<Collection("Programm")>
Public Class MeldungTest

    ''' <summary>
    ''' Inserts one message text (object 30100, number 5) into the message database and an SMTP
    ''' setting into the local database, then starts the program. It resets strBUG, strPcERRMES and
    ''' intRESP so each test sees only what the dialog changes; intRESP starts at -1, so any value
    ''' the dialog sets is visible.
    ''' </summary>
    Private Function funVORBEREITEN() As frmMAIN
        subAUFBAU()
        funSQL(Path.Combine(strPROG, "QTMMES10.accdb"), "INSERT INTO tblMessage (MESOBJ, MESNR, MESTYP, MESHED, MESTX, MESYES, MESNO, MESOK, MESSFN, MESSEC) VALUES (30100, 5, 'DE', 'Achtung', 'Datei fehlt', 1, 1, 1, 1, 2)")
        funSQL(Path.Combine(strPROG, "QTMLOC10.accdb"), "INSERT INTO tblParameter (PANR, PASMTPNAM, PASMTPUSR, PASMTPPWD, PASMTPSSL) VALUES (1, '127.0.0.1', 'qtm@firma.example', 'x', 0)")
        Dim frm As frmMAIN = funSTART()
        Assert.True(cDB.DB_OPEN())
        strBUG = "AUS-101"
        strPcERRMES = ""
        intRESP = -1
        Return frm
    End Function

    ' Zeigt die Meldung; funAKTION bedient den modalen Dialog, bis sie True zurückgibt
    Private Function funMELDUNG(intNR As Integer, funAKTION As Func(Of frmMESSAGE, Boolean)) As Boolean
        ' showMesForm blocks on a modal dialog, so a Windows Forms timer on the same UI thread
        ' polls every 100 ms and hands the visible dialog to funAKTION. The timer stops once
        ' funAKTION returns True. After 20 seconds the dialog is closed so a test cannot hang, and
        ' the timer is disposed in Finally in every case.
        Dim datENDE As Date = Now.AddSeconds(20)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim frmM As frmMESSAGE = Application.OpenForms.OfType(Of frmMESSAGE).FirstOrDefault
                                 If frmM Is Nothing OrElse Not frmM.Visible Then Exit Sub
                                 If Now > datENDE Then frmM.Close()
                                 If funAKTION(frmM) Then tmr.Stop()
                             End Sub
        tmr.Start()
        Try
            Return cMES.showMesForm(30100, intNR, "DE")
        Finally
            tmr.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub Meldung_zeigtTextDannNachCountdownDieKnoepfe()
        Dim frm As frmMAIN = funVORBEREITEN()
        Try
            Dim strANFANG As String = Nothing
            Dim bolFOKUS, bolABBRECHEN As Boolean
            ' The first tick records the starting state: the header, the object and number joined
            ' as "30100 - 5", the text, the value of strBUG, and whether but03 and but02 are
            ' visible. The expected string needs both hidden; the action then waits until but02
            ' appears.
            Assert.True(funMELDUNG(5, Function(f)
                                          If strANFANG Is Nothing Then strANFANG = String.Join("/", f.lbl00.Text, f.txt01.Text, f.txt02.Text.Trim, f.txt03.Text, f.but03.Visible, f.but02.Visible)
                                          If Not f.but02.Visible Then Return False
                                          bolFOKUS = f.ActiveControl Is f.but02
                                          bolABBRECHEN = f.but01.Visible
                                          f.but02.PerformClick()
                                          Return True
                                      End Function))
            Assert.Equal("Achtung/30100 - 5/Datei fehlt/AUS-101/False/False", strANFANG)
            ' Once but02 shows, it must hold the focus, but01 must stay hidden, and clicking but02
            ' must leave intRESP at 7.
            Assert.True(bolFOKUS)
            Assert.False(bolABBRECHEN)
            Assert.Equal(7, intRESP)
            ' Message number 99 has no record, so showMesForm must return False.
            Assert.False(funMELDUNG(99, Function(f) True))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub MeldungMitEmail_gehtAnDenSmtpServerAusTblParameter()
        Dim frm As frmMAIN = funVORBEREITEN()
        Dim strLOG As String = "/tmp/QTMEXC10_SMTP.log"
        ' The log may already hold mail from earlier runs, so only the text written after this
        ' length is searched.
        Dim intVORHER As Integer = If(File.Exists(strLOG), File.ReadAllText(strLOG).Length, 0)
        Try
            Assert.True(funMELDUNG(5, Function(f)
                                          If Not f.but04.Visible Then Return False
                                          f.chk04.Checked = True
                                          f.but04.PerformClick()
                                          Return True
                                      End Function))
            Assert.Equal(0, intRESP)
            ' Delivery to the log is not immediate, so funWARTEN polls the condition for up to 10
            ' before the test gives up.
            Assert.True(funWARTEN(Function() File.ReadAllText(strLOG).Length > intVORHER AndAlso File.ReadAllText(strLOG).Substring(intVORHER).Contains("Datei fehlt"), 10))
            ' The sender configured in the local tblParameter must appear in the logged mail.
            Assert.Contains("qtm@firma.example", File.ReadAllText(strLOG).Substring(intVORHER))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Protokoll_jeAufrufEineZeileUndTextdateiNebenDerDatenbank()
        Dim frm As frmMAIN = funVORBEREITEN()
        Try
            Assert.True(cMES.funPROTOKOLL("erster Eintrag"))
            intRESP = 6
            Assert.True(cMES.funPROTOKOLL("zweiter Eintrag"))
            ' PRLFDNR orders the entries by insertion, and each funPROTOKOLL call must add exactly
            ' one row.
            Dim dtPR As DataTable = funSQL(strFIL, "SELECT PRTEXT, PRERR, PRRSLT, PROBJ FROM tblPROTOKOLL ORDER BY PRLFDNR")
            Assert.Equal({"erster Eintrag", "zweiter Eintrag"}, dtPR.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
            ' The second row carries the values current at its call: strBUG from the setup,
            ' intRESP set to 6 just before, and 30100 as the object.
            Assert.Equal({"AUS-101", "6", "30100"}, {dtPR.Rows(1)(1).ToString, dtPR.Rows(1)(2).ToString, dtPR.Rows(1)(3).ToString})
            Assert.True(cMES.funPROTEXP("Prüfung Größe"))
            ' funPROTEXP writes to PROTOKOLL.TXT in the data folder and spells out umlauts and ß.
            ' For example, "Prüfung Größe" becomes "Pruefung Groesse" followed by a line break.
            Assert.Equal("Pruefung Groesse" & Environment.NewLine, File.ReadAllText(Path.Combine(strDATEN, "PROTOKOLL.TXT")))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
