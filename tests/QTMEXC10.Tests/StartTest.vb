''' <summary>
''' Checks what a single start leaves behind: protocol lines for the start, the database and the
''' first run, and the EXCAKTIV.TXT marker. It also checks the MOBERUF column added to
''' tblMonatsabschluss and the next-run time shown on the form.
''' </summary>
<Collection("Programm")>
Public Class StartTest

    <Fact>
    Public Sub Start_schreibtProtokollMarkerFeldUndIntervall()
        ' An interval of 5 must appear in the protocol as 300000, that is 5 × 60000 ms.
        subAUFBAU(5)
        Dim frm As frmMAIN = funSTART()
        Try
            Dim strPROT As String = funPROTOKOLL()
            Assert.Contains("Start QTMEXC10; Interval: 300000", strPROT)
            Assert.Contains("Datenbank: " & strFIL, strPROT)
            Assert.Contains("<ausfuehren> beendet", strPROT)
            Assert.True(File.Exists(Path.Combine(strPROG, "EXCAKTIV.TXT")))
            Assert.True(funSQL(strFIL, "SELECT * FROM tblMonatsabschluss").Columns.Contains("MOBERUF"))
            Dim strNAECHST As String = frm.txtINTVAL.Text
            ' txtINTVAL shows a time of day. Added to today, it must lie 3.5 to 5.5 minutes ahead,
            ' which allows about a minute of slack around the 5-minute interval.
            Dim datNAECHST As Date = Date.Today.Add(TimeSpan.Parse(strNAECHST))
            Assert.InRange((datNAECHST - Now).TotalMinutes, 3.5, 5.5)
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
