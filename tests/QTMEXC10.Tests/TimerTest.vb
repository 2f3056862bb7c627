''' <summary>
''' Drives the main form's exchange timer by calling its tick handler directly, then checks the
''' databases, the protocol file and whether the form has disposed itself. Each test rebuilds the
''' environment with subAUFBAU, starts the form with funSTART and ends it with subENDE in Finally.
''' The xUnit collection keeps these tests from running in parallel with others in the same
''' collection, which matters because all of them share the program folder and module state.
''' </summary>
<Collection("Programm")>
Public Class TimerTest

    Private Sub subTICK(frm As frmMAIN)
        ' Invokes the private handler through reflection, so a tick runs at once instead of after
        ' the timer interval.
        funAUFRUF(frm, "tmrEXCHANGE_Tick", frm, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub ZweiTicks_buchenJeweilsDieVorherAbgelegteDatei()
        subAUFBAU()
        subSTAMMDATEN()
        subPERSON("P1", "Mueller", "Anna")
        Dim frm As frmMAIN = funSTART()
        Try
            For intTICK As Integer = 1 To 2
                ' The file names differ per pass, U1_261211_0815.BUC and then U1_261212_0815.BUC.
                ' Counts of 1 and then 2 show that each tick books only the newly dropped file.
                funUHRDATEI(strIMPORT, "U1_26121" & intTICK & "_0815.BUC", "P1|1100|0815|a|")
                subTICK(frm)
                Assert.Equal(intTICK, funSQL(strFIL, "SELECT * FROM tblBuchungenPositionen").Rows.Count)
                Assert.Equal(intTICK, funSQL(strFIL, "SELECT * FROM tblBuchungenKopfdaten").Rows.Count)
            Next
            Assert.Contains("tmrEXCHANGE ausgeloest. Zaehler: 2", funPROTOKOLL())
            Assert.True(frm.tmrEXCHANGE.Enabled)
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub NachSechzigLaeufen_startetQSTXST10UndEndet()
        subAUFBAU()
        Dim strSKRIPT As String = Path.Combine(strPROG, "QSTXST10.EXE")
        ' Writes an executable shell script named QSTXST10.EXE whose only effect is the log file,
        ' so the test can see that it was started.
        File.WriteAllText(strSKRIPT, "#!/bin/sh" & vbLf & "echo gestartet > """ & Path.Combine(strPROG, "QSTXST10.LOG") & """" & vbLf)
        Process.Start("chmod", "755 " & strSKRIPT).WaitForExit()
        Dim frm As frmMAIN = funSTART()
        Try
            ' With the run counter set to 60, the next tick is expected to start QSTXST10 and
            ' close the form.
            intPRGCOUNT = 60
            subTICK(frm)
            Assert.True(funWARTEN(Function() File.Exists(Path.Combine(strPROG, "QSTXST10.LOG")), 10))
            Assert.Contains("Neustart ausgeloest", funPROTOKOLL())
            Assert.True(funWARTEN(Function() frm.IsDisposed, 5))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub SchaltflaecheBeenden_endetUndLoeschtDieDateiAktiv()
        subAUFBAU()
        Dim frm As frmMAIN = funSTART()
        Try
            ' minimiert im Tray; wie der Benutzer: Doppelklick auf das Tray-Symbol, dann "beenden"
            Assert.False(frm.Visible)
            funAUFRUF(frm, "NotifyIcon1_DoubleClick", frm, EventArgs.Empty)
            Assert.True(funWARTEN(Function() frm.butENDE.CanSelect, 2))
            frm.butENDE.PerformClick()
            Assert.True(funWARTEN(Function() frm.IsDisposed, 5))
            Assert.False(File.Exists(Path.Combine(strPROG, "EXCAKTIV.TXT")))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub DateiAktivEntfernt_endetInnerhalbVonSekunden()
        subAUFBAU()
        Dim frm As frmMAIN = funSTART()
        Try
            File.Delete(Path.Combine(strPROG, "EXCAKTIV.TXT"))
            ' No tick is called here, so the form must notice the missing file through its own
            ' timers, which funWARTEN keeps running.
            Assert.True(funWARTEN(Function() frm.IsDisposed, 10))
            Assert.Contains("Datei <aktiv> fehlt; beenden", funPROTOKOLL())
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub DateiAktivFehltBeimTick_endetDasProgramm()
        subAUFBAU()
        Dim frm As frmMAIN = funSTART()
        Try
            File.Delete(Path.Combine(strPROG, "EXCAKTIV.TXT"))
            subTICK(frm)
            Assert.True(funWARTEN(Function() frm.IsDisposed, 5))
            Assert.Contains("Programm beenden", funPROTOKOLL())
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
