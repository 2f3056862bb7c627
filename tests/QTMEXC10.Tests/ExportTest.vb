''' <summary>
''' Checks the files the exchange writes for each active clock: a person list, an order list and a
''' leave-request list. Each file is named after the clock and the yyMMdd of the run day plus an
''' extension, and is placed in the profile's target folder. Inactive persons and long-decided
''' requests must be left out. Nothing may remain in the local EXPORT folder.
''' </summary>
<Collection("Programm")>
Public Class ExportTest

    <Fact>
    Public Sub ExportJeUhr_PersonalAuftraegeUndUrlaubsantraege()
        subAUFBAU()
        subSTAMMDATEN(strNETZ)
        funSQL(strFIL, "INSERT INTO tblStempeluhr (SUNR, SUMANR, SUSTORT, SUDEAKTIV, SUTRANSTYP) VALUES ('U2', '1', '1', 0, 1)")
        subPERSON("P1", "Mueller", "Anna")
        subPERSON("P2", "Schmidt", "Bernd")
        ' P3 is inactive and must not appear in either clock's person file.
        subPERSON("P3", "Alt", "Carl", bolAKTIV:=False)
        funSQL(strFIL, "INSERT INTO tblAuftrag (AUMANR, AUSTORT, AUNR, AUBEZ) VALUES ('1', '1', 'A1', 'Montage')")
        funSQL(strFIL, "INSERT INTO tblUrlaubsantrag (UAMANR, UASTORT, UAPNNR, UASTATUS, UAVONDAT, UAVONTYP, UABISDAT, UABISTYP, UAURLTYP, UAERFDAT, UABEMERK) VALUES ('1', '1', 'P1', 1, ?, 1, ?, 1, 1, ?, 'Reise')", #2/1/2027#, #2/5/2027#, #12/1/2026#)
        ' The status 9 request for P2 was decided long before the run, so it falls outside the
        ' export window and only P1's open request is expected.
        funSQL(strFIL, "INSERT INTO tblUrlaubsantrag (UAMANR, UASTORT, UAPNNR, UASTATUS, UAVONDAT, UAVONTYP, UABISDAT, UABISTYP, UAURLTYP, UABESCHDAT) VALUES ('1', '1', 'P2', 9, ?, 1, ?, 1, 1, ?)", #2/1/2024#, #2/5/2024#, #1/1/2024#)
        Dim frm As frmMAIN = funSTART()
        Try
            Dim strTAG As String = Format(Today, "yyMMdd")
            ' U1 from the master data and U2 inserted above belong to the same profile, so both
            ' must get identical files.
            For Each strUHR As String In {"U1", "U2"}
                Dim strADR() As String = funZEILEN(Path.Combine(strNETZ, strUHR & "_" & strTAG & ".ADR"))
                Assert.Equal({"P1|Mueller|Anna|12,5|3,25|0|", "P2|Schmidt|Bernd|12,5|3,25|0|"}, strADR)
                Assert.Equal({"A1|Montage|"}, funZEILEN(Path.Combine(strNETZ, strUHR & "_" & strTAG & ".AUF")))
                Dim strUAS() As String = funZEILEN(Path.Combine(strNETZ, strUHR & "_" & strTAG & ".UAS"))
                Assert.Single(strUAS)
                Assert.StartsWith("P1|1|01.02.2027|1|05.02.2027|1|1|01.12.2026|", strUAS(0))
            Next
            Assert.Empty(Directory.GetFiles(Path.Combine(strPROG, "EXPORT")))
        Finally
            subENDE(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Urlaubsantraege_beschiedeneNurBis65TageNachDemBescheid()
        subAUFBAU()
        subSTAMMDATEN(strNETZ)
        ' One decided request is dated ten days and the other seventy days after its decision.
        ' Only the first is exported, which brackets the 65-day limit without pinning its exact
        ' edge.
        For Each objTAGE As Object() In {New Object() {"P1", -10}, New Object() {"P2", -70}}
            funSQL(strFIL, "INSERT INTO tblUrlaubsantrag (UAMANR, UASTORT, UAPNNR, UASTATUS, UAVONDAT, UAVONTYP, UABISDAT, UABISTYP, UAURLTYP, UABESCHDAT) VALUES ('1', '1', ?, 9, ?, 1, ?, 1, 1, ?)", objTAGE(0), #3/1/2027#, #3/2/2027#, Today.AddDays(CInt(objTAGE(1))))
        Next
        Dim frm As frmMAIN = funSTART()
        Try
            Dim strUAS() As String = funZEILEN(Path.Combine(strNETZ, "U1_" & Format(Today, "yyMMdd") & ".UAS"))
            Assert.Single(strUAS)
            Assert.StartsWith("P1|9|01.03.2027|", strUAS(0))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
