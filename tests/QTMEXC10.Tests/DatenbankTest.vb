''' <summary>
''' Exercises the database layer cDB through the running program. It covers the default transfer
''' dates written during the exchange and the execute helpers that run the statement held in the
''' global strPcSQL against the data file and the temporary database. It also covers lookups driven
''' by key values placed in globals and properties before each open or find call. funMELDUNGEN
''' returns the messages produced while its delegate runs, which lets the tests count the error
''' reports.
''' </summary>
<Collection("Programm")>
Public Class DatenbankTest

    <Fact>
    Public Sub Austausch_setztLeereTransferdatenAuf2000UndLaesstGesetzte()
        subAUFBAU()
        subPERSON("P1", "Mueller", "Anna")
        subPERSON("P2", "Schmidt", "Bernd")
        ' P2 and order A2 get an explicit transfer date while the others stay empty. The start
        ' must fill the empty ones with the fixed base date and leave the set values alone.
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

    ' Anweisungen in strPcSQL: die gesetzte läuft, ein Fehler gibt False und lässt die Verbindung geschlossen
    <Fact>
    Public Sub Ausfuehren_strPcSQLLaeuftUndFehlerSchliessenDieVerbindung()
        subAUFBAU()
        subPERSON("P1", "Mueller", "Anna")
        Dim frm As frmMAIN = funSTART()
        Try
            Assert.True(cDB.DB_OPEN())
            Dim lstERGEBNIS As New List(Of Boolean)
            Dim lstMELD As List(Of String) = funMELDUNGEN(Sub()
                                                               ' The same failing statement goes to both databases,
                                                               ' so each execute call returns False and adds one
                                                               ' message.
                                                               strPcSQL = "UPDATE tblFEHLT SET X = 1"
                                                               lstERGEBNIS.Add(cDB.tFIL_EXECUTE())
                                                               lstERGEBNIS.Add(cDB.tTMP_EXECUTE())
                                                               strPcSQL = "UPDATE tblPersonal SET PNVOR = 'Berta'"
                                                               lstERGEBNIS.Add(cDB.tFIL_EXECUTE())
                                                               strPcSQL = "CREATE TABLE ttmpLEER (A INT)"
                                                               lstERGEBNIS.Add(cDB.tTMP_EXECUTE())
                                                               ' Spalte in anderer Schreibweise vorhanden: ALTER schlägt fehl
                                                               lstERGEBNIS.Add(cDB.funCREFLD(1, "tblMonatsabschluss", "moberuf", 4, 0))
                                                               strPcSQL = "UPDATE tblPersonal SET PNNACH = 'Meier'"
                                                               lstERGEBNIS.Add(cDB.tFIL_EXECUTE())
                                                           End Sub)
            ' Traced in order: the missing table gives False on the data file and False on the
            ' temporary database, and the two valid statements give True, True. The column name
            ' that differs only in case makes funCREFLD return False, and the final update after
            ' these failures still gives True. The three False results account for the three
            ' messages.
            Assert.Equal({False, False, True, True, False, True}, lstERGEBNIS)
            Assert.Equal(3, lstMELD.Count)
            ' Both updates are stored, so the earlier failed statements neither undo nor block the
            ' valid ones.
            Assert.Equal({"Meier", "Berta"}, funSQL(strFIL, "SELECT PNNACH, PNVOR FROM tblPersonal").Rows(0).ItemArray)
        Finally
            subENDE(frm)
        End Try
    End Sub

    ' Suchen nach dem Schlüssel in geladenen Tabellen
    <Fact>
    Public Sub Suchen_findenDieGeladenenZeilen()
        subAUFBAU()
        subSTAMMDATEN()
        ' The calendar table lives in the data file and the plan table in QTMTMP10.accdb, matching
        ' the separate tPK and tTP calls.
        funSQL(strFIL, "CREATE TABLE tblPersonalKalender (PKMANR VARCHAR(10) NOT NULL, PKSTORT VARCHAR(10) NOT NULL, PKPNNR VARCHAR(20) NOT NULL, PKDATUM INT NOT NULL, PKID INT, PKTYP VARCHAR(5), PKBEMERK VARCHAR(50), PRIMARY KEY (PKMANR, PKSTORT, PKPNNR, PKDATUM))")
        funSQL(strFIL, "INSERT INTO tblPersonalKalender VALUES ('1', '1', 'P1', 20261214, 5, 'U', NULL)")
        funSQL(Path.Combine(strPROG, "QTMTMP10.accdb"), "CREATE TABLE ttmpPersKalender (TPLFDNR INT NOT NULL PRIMARY KEY, TPTEXT VARCHAR(20))")
        funSQL(Path.Combine(strPROG, "QTMTMP10.accdb"), "INSERT INTO ttmpPersKalender VALUES (3, 'Plan')")
        Dim frm As frmMAIN = funSTART()
        Try
            Assert.True(cDB.DB_OPEN())
            Assert.Empty(funMELDUNGEN(Sub()
                                          ' The find calls read their keys from the globals and
                                          ' properties set here, so these must be set before the
                                          ' open and find calls.
                                          strPcMANR = "1" : strPcSTORT = "1" : cDB.PersonNumber = "P1" : lngPcDATUM = 20261214
                                          ' And, unlike AndAlso, evaluates the find call even if
                                          ' the open fails; the assertion then fails on the
                                          ' combined result.
                                          Assert.True(cDB.tPK_OPEN() And cDB.tPK_FIND())
                                          Assert.Equal(5L, cDB.tPKID)
                                          cDB.DayPlanSequence = 3
                                          Assert.True(cDB.tTP_OPEN() And cDB.tTP_FIND())
                                          Assert.Equal("Plan", cDB.DayPlanRow("TPTEXT"))
                                          strPcSQL = "SELECT * FROM tblZeitmodellTag WHERE ZTZMLFD = ? AND ZTTAG = ?"
                                          cDB.TimeModelNumber = "7"
                                          ' Each tZT_OPEN_SQL call runs strPcSQL with the current
                                          ' number and day. After the loop the detail table holds
                                          ' only the rows of day 2, so each call replaces the
                                          ' loaded table instead of appending to it.
                                          For intTAG As Integer = 1 To 2
                                              cDB.TimeModelScheduleDay = intTAG
                                              Assert.True(cDB.tZT_OPEN_SQL())
                                          Next
                                      End Sub))
            Dim dtTAGE As DataTable = funFELD(cDB, "TimeModelScheduleDetailTable")
            Assert.Equal({2}, dtTAGE.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ZTTAG"))).ToArray)
        Finally
            subENDE(frm)
        End Try
    End Sub

End Class
