<Collection("Programm")>
Public Class DatenbankTest

    <Fact>
    Public Sub Austausch_setztLeereTransferdatenAuf2000UndLaesstGesetzte()
        subAUFBAU()
        subPERSON("P1", "Mueller", "Anna")
        subPERSON("P2", "Schmidt", "Bernd")
        funSQL(strFIL, "UPDATE tblPersonal SET PNTRANSDAT = ? WHERE PNNR = 'P2'", #3/4/2025#)
        funSQL(strFIL, "INSERT INTO tblAuftrag (AUMANR, AUSTORT, AUNR, AUBEZ) VALUES ('1', '1', 'A1', 'Montage')")
        funSQL(strFIL, "INSERT INTO tblAuftrag (AUMANR, AUSTORT, AUNR, AUBEZ, AUTRANSDAT) VALUES ('1', '1', 'A2', 'Wartung', ?)", #3/4/2025#)
        Dim frm As frmMAIN = funSTART()
        Try
            Dim dtPN As DataTable = funSQL(strFIL, "SELECT PNTRANSDAT FROM tblPersonal ORDER BY PNNR")
            Assert.Equal(#1/1/2000#, CDate(dtPN.Rows(0)(0)))
            Assert.Equal(#3/4/2025#, CDate(dtPN.Rows(1)(0)))
            Dim dtAU As DataTable = funSQL(strFIL, "SELECT AUTRANSDAT FROM tblAuftrag ORDER BY AUNR")
            Assert.Equal(#1/1/2000#, CDate(dtAU.Rows(0)(0)))
            Assert.Equal(#3/4/2025#, CDate(dtAU.Rows(1)(0)))
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
