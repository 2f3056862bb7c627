Imports System.Windows.Forms

Partial Public Class Database

    '###################################################################################
    'Tabelle: tblPersonalKalender
    Public Function tPK_UPDATE() As Boolean
        ' Every routine here keeps the same contract. The result starts as True and is set to
        ' False only in the Catch, after the error has been shown in a message box. Callers
        ' therefore test the Boolean and never receive the exception themselves.
        tPK_UPDATE = True
        Try
            ' Building a command builder on the adapter lets it generate INSERT, UPDATE and DELETE
            ' statements from the adapter's select command when Update runs. Those statements need
            ' the primary key loaded when the table was opened. The new builder replaces whatever
            ' SharedCommandBuilder held before.
            SharedCommandBuilder = New OleDb.OleDbCommandBuilder(PersonnelCalendarAdapter)
            ' Update sends one statement for each row whose RowState is Added, Modified or
            ' Deleted, then accepts the changes. A second call with no edits in between writes
            ' nothing.
            PersonnelCalendarAdapter.Update(PersonnelCalendarTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblPersonalKalender_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            ' The message joins three parts, separated by line feeds: the exception text, the last
            ' 51 characters of its stack trace (the whole trace when it is shorter) and the
            ' exception source.
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_UPDATE = False
        End Try
    End Function
    Public Function tPK_CLOSE() As Boolean
        tPK_CLOSE = True
        Try
            ' Only this table's command, adapter and rows are released. The connection the command
            ' used is not closed here, so other tables on the same connection are unaffected.
            PersonnelCalendarCommand.Dispose()
            PersonnelCalendarAdapter.Dispose()
            PersonnelCalendarTable.Clear()
            PersonnelCalendarTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblPersonalKalender_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_CLOSE = False
        End Try
    End Function
    Public Function tPK_CLOSE_SQL() As Boolean
        tPK_CLOSE_SQL = True
        Try
            ' This is the same teardown as tPK_CLOSE, but for the detail command, adapter and
            ' table rather than the table-direct ones.
            PersonnelCalendarDetailCommand.Dispose()
            PersonnelCalendarDetailAdapter.Dispose()
            PersonnelCalendarDetailTable.Clear()
            PersonnelCalendarDetailTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblPersonalKalender_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_CLOSE_SQL = False
        End Try
    End Function

    '###################################################################################
    'Tabelle: ttmpProtokollMonatsabschluss
    Public Function tPM_OPEN() As Boolean
        tPM_OPEN = True
        Try
            ' Clearing first makes the fill reload the log from scratch. Rows deleted in the
            ' database since the last open do not stay in memory.
            MonthlySummaryLogTable.Clear()
            With MonthlySummaryLogCommand
                .Connection = conTMP
                .CommandText = "ttmpProtokollMonatsabschluss"
                ' With TableDirect, CommandText is a table name, so the provider returns every row
                ' and column of the temporary log table with no filter.
                .CommandType = CommandType.TableDirect
            End With
            MonthlySummaryLogAdapter.SelectCommand = MonthlySummaryLogCommand
            ' AddWithKey copies the table's primary key into the DataTable schema during the fill.
            ' The command builder in tPM_UPDATE relies on that key to build its UPDATE and DELETE
            ' statements.
            MonthlySummaryLogAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' Fill opens conTMP if it is closed and returns it to closed afterwards, so no
            ' explicit open is needed here.
            MonthlySummaryLogAdapter.Fill(MonthlySummaryLogTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpProtokollMonatsabschluss_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPM_OPEN = False
        End Try
    End Function
    Public Function tPM_UPDATE() As Boolean
        tPM_UPDATE = True
        Try
            ' This depends on tPM_OPEN having run, because that fill gave the adapter its select
            ' command and the table its key. Without them the builder cannot produce statements
            ' and Update ends in the Catch.
            SharedCommandBuilder = New OleDb.OleDbCommandBuilder(MonthlySummaryLogAdapter)
            MonthlySummaryLogAdapter.Update(MonthlySummaryLogTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpProtokollMonatsabschluss_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPM_UPDATE = False
        End Try
    End Function
    Public Function tPM_CLOSE() As Boolean
        tPM_CLOSE = True
        Try
            MonthlySummaryLogCommand.Dispose()
            MonthlySummaryLogAdapter.Dispose()
            MonthlySummaryLogTable.Clear()
            MonthlySummaryLogTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpProtokollMonatsabschluss_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPM_CLOSE = False
        End Try
    End Function

    '###################################################################################
    Public Function tTMP_EXECUTE() As Boolean
        ' Runs whatever statement is in strPcSQL against the temporary database, using a new
        ' command each time. The caller must place the statement in strPcSQL beforehand; the only
        ' result is success or failure.
        Try
            Using cBak As New OleDb.OleDbCommand
                cBak.Connection = cDB.conTMP
                ' The connection is opened explicitly because ExecuteNonQuery, unlike Fill, needs
                ' an open connection. Open throws if cDB.conTMP is already open, and the outer
                ' Catch reports that error.
                cBak.Connection.Open()
                cBak.CommandText = strPcSQL
                Try
                    ' An error raised by the statement itself is handled by this inner Catch,
                    ' which closes the connection and leaves through Exit Function. The Using
                    ' block still disposes the command on that way out.
                    cBak.ExecuteNonQuery()
                    cBak.Connection.Close()
                Catch ex As Exception : strPcERRMES = "QTMEXC10/Error EXECUTE QTMTMP10: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
                    cBak.Connection.Close()
                    MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tTMP_EXECUTE = False
                    Exit Function
                End Try
            End Using
            ' Unlike the other routines, the result is not preset. It stays at its default of
            ' False and becomes True only here, after the statement ran and the connection was
            ' closed.
            tTMP_EXECUTE = True
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error EXECUTE QTMTMP10: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTMP_EXECUTE = False
        End Try
    End Function

    '###################################################################################
    'Tabelle: ttmpPersKalender
    Public Function tTP_OPEN() As Boolean
        tTP_OPEN = True
        Try
            ' Loads ttmpPersKalender by table name from the temporary database, like tPM_OPEN.
            ' DayPlanTable is not cleared first, so a repeated open fills into the rows already
            ' present.
            With DayPlanCommand
                .Connection = conTMP
                .CommandText = "ttmpPersKalender"
                .CommandType = CommandType.TableDirect
            End With
            DayPlanAdapter.SelectCommand = DayPlanCommand
            DayPlanAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DayPlanAdapter.Fill(DayPlanTable)

        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpPersKalender_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTP_OPEN = False
        End Try
    End Function
    Public Function tTP_FIND() As Boolean
        tTP_FIND = True
        Try
            ' Finds the row whose single primary-key value equals DayPlanSequence.
            ' DataRowCollection.Find returns Nothing when no row matches and throws when the table
            ' has no primary key. A missing row therefore still returns True, and callers must
            ' test DayPlanRow.
            DayPlanRow = DayPlanTable.Rows.Find(DayPlanSequence)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpPersKalender_FIND: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTP_FIND = False
        End Try
    End Function
    Public Function tTP_UPDATE() As Boolean
        tTP_UPDATE = True
        Try
            ' Writes edits made to DayPlanTable, including those made through DayPlanRow, back to
            ' ttmpPersKalender through a new command builder.
            SharedCommandBuilder = New OleDb.OleDbCommandBuilder(DayPlanAdapter)
            DayPlanAdapter.Update(DayPlanTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpPersKalender_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTP_UPDATE = False
        End Try
    End Function
    Public Function tTP_CLOSE() As Boolean
        tTP_CLOSE = True
        Try
            DayPlanCommand.Dispose()
            DayPlanAdapter.Dispose()
            DayPlanTable.Clear() : DayPlanTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error ttmpPersKalender_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tTP_CLOSE = False
        End Try
    End Function

    '###################################################################################
    'Tabelle: tblZeitmodell
    Public Function tZM_OPEN() As Boolean
        ' Loads the whole time-model table over FileConnection. tZM_FIND searches only this
        ' in-memory copy, so this routine must run first.
        tZM_OPEN = True
        Try
            With TimeModelCommand
                .Connection = FileConnection
                .CommandText = "tblZeitmodell"
                .CommandType = CommandType.TableDirect
            End With
            TimeModelAdapter.SelectCommand = TimeModelCommand
            ' AddWithKey gives TimeModelTable the composite key that tZM_FIND passes as a
            ' three-value array. Because the table is not cleared, a repeated open merges rows by
            ' that key instead of duplicating them.
            TimeModelAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            TimeModelAdapter.Fill(TimeModelTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_OPEN = False
        End Try
    End Function
    Public Function tZM_OPEN_SQL() As Boolean
        tZM_OPEN_SQL = True
        ' The command comes from CRECOMM, given strPcSQL and the current strPcMANR and strPcSTORT.
        ' This call and the Clear below run before the Try. An exception from either reaches the
        ' caller without a message box and without a False result.
        TimeModelDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)
        ' Clearing ensures TimeModelDetailTable holds only the rows of the current query.
        TimeModelDetailTable.Clear()
        Try
            TimeModelDetailAdapter.SelectCommand = TimeModelDetailCommand
            ' Only the fill is inside the Try, so only errors while running the query produce the
            ' message box and the False result.
            TimeModelDetailAdapter.Fill(TimeModelDetailTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_OPEN_SQL = False
        End Try
    End Function
    Public Function tZM_FIND() As Boolean
        tZM_FIND = True
        Try
            ' The array values must follow the order of the key columns loaded by tZM_OPEN.
            ' strPcMANR, strPcSTORT and TimeModelNumber must all be set before the call.
            TimeModelRow = TimeModelTable.Rows.Find({strPcMANR, strPcSTORT, TimeModelNumber})
            If TimeModelRow IsNot Nothing Then
                ' ZMLFDNR is stored in TimeModelSequence, which tZT_FIND uses as the first part of
                ' its key. tZM_FIND therefore has to find a row before a day schedule can be
                ' looked up.
                TimeModelSequence = TimeModelRow.Item("ZMLFDNR")
                ' A null description is replaced by a visible placeholder text rather than left
                ' empty.
                If TimeModelRow.Item("ZMBEZ") Is DBNull.Value Then : TimeModelDescription = "F E H L T !"
                Else : TimeModelDescription = TimeModelRow.Item("ZMBEZ")
                End If
                If TimeModelRow.Item("ZMKURZ") Is DBNull.Value Then : TimeModelShortName = "  "
                Else : TimeModelShortName = TimeModelRow.Item("ZMKURZ")
                End If
                ' A null ZMWOCHE counts as weekly, and a null ZMSCHICHT counts as no shift. A row
                ' with both columns empty therefore yields weekly True and shift False.
                If TimeModelRow.Item("ZMWOCHE") Is DBNull.Value Then : TimeModelWeekly = True
                Else : TimeModelWeekly = TimeModelRow.Item("ZMWOCHE")
                End If
                If TimeModelRow.Item("ZMSCHICHT") Is DBNull.Value Then : tZMSCHICHT = False
                Else : tZMSCHICHT = TimeModelRow.Item("ZMSCHICHT")
                End If
                ' This keeps at least one of the two flags set. For example, ZMWOCHE False with
                ' ZMSCHICHT null gives False and False, so weekly is forced back to True. ZMWOCHE
                ' False with ZMSCHICHT True stays a shift-only model.
                If TimeModelWeekly = False And tZMSCHICHT = False Then TimeModelWeekly = True
                If TimeModelRow.Item("ZMKARMIN") Is DBNull.Value Then : TimeModelCardMinimum = 0
                Else : TimeModelCardMinimum = TimeModelRow.Item("ZMKARMIN")
                End If
            Else
                ' When no row matches, TimeModelNumber is blanked, TimeModelSequence set to 0 and
                ' the flags get the same defaults as for null columns. TimeModelShortName keeps
                ' its earlier value. The function still returns True.
                TimeModelNumber = ""
                TimeModelSequence = 0
                ' This placeholder has no trailing exclamation mark, unlike the one used for a
                ' null ZMBEZ, so the two cases can be told apart.
                TimeModelDescription = "F E H L T"
                TimeModelWeekly = True
                tZMSCHICHT = False
                TimeModelCardMinimum = 0
            End If
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_FIND: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_FIND = False
        End Try
    End Function
    Public Function tZM_UPDATE() As Boolean
        tZM_UPDATE = True
        Try
            ' Saves changes to TimeModelTable over FileConnection. This relies on the key and
            ' select command set up by tZM_OPEN.
            SharedCommandBuilder = New OleDb.OleDbCommandBuilder(TimeModelAdapter)
            TimeModelAdapter.Update(TimeModelTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_UPDATE = False
        End Try
    End Function
    Public Function tZM_CLOSE() As Boolean
        tZM_CLOSE = True
        Try
            TimeModelCommand.Dispose()
            TimeModelAdapter.Dispose()
            TimeModelTable.Clear()
            TimeModelTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_CLOSE = False
        End Try
    End Function
    Public Function tZM_CLOSE_SQL() As Boolean
        tZM_CLOSE_SQL = True
        Try
            TimeModelDetailCommand.Dispose()
            TimeModelDetailAdapter.Dispose()
            TimeModelDetailTable.Clear()
            TimeModelDetailTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodell_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZM_CLOSE_SQL = False
        End Try
    End Function

    '###################################################################################
    'Tabelle: tblZeitmodellTag
    Public Function tZT_OPEN() As Boolean
        tZT_OPEN = True
        Try
            ' Loads every day schedule of every time model at once. tZT_FIND then picks a single
            ' model and day from this table in memory.
            With TimeModelScheduleCommand
                .Connection = FileConnection
                .CommandText = "tblZeitmodellTag"
                .CommandType = CommandType.TableDirect
            End With
            TimeModelScheduleAdapter.SelectCommand = TimeModelScheduleCommand
            TimeModelScheduleAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            TimeModelScheduleAdapter.Fill(TimeModelScheduleTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodellTag_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZT_OPEN = False
        End Try
    End Function
    Public Function tZT_OPEN_SQL() As Boolean
        tZT_OPEN_SQL = True
        ' CRECOMM receives the statement in strPcSQL together with TimeModelNumber and
        ' TimeModelScheduleDay. Like tZM_OPEN_SQL, the detail table is cleared before the fill.
        TimeModelScheduleDetailCommand = CRECOMM(strPcSQL, TimeModelNumber, TimeModelScheduleDay)
        TimeModelScheduleDetailTable.Clear()
        Try
            TimeModelScheduleDetailAdapter.SelectCommand = TimeModelScheduleDetailCommand
            TimeModelScheduleDetailAdapter.Fill(TimeModelScheduleDetailTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodellTag_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZT_OPEN_SQL = False
        End Try
    End Function
    Public Function tZT_FIND() As Boolean
        tZT_FIND = True
        Try
            ' The key is the model sequence found by tZM_FIND plus TimeModelScheduleDay, which the
            ' caller sets beforehand. The pair must match the order of the key columns loaded by
            ' tZT_OPEN.
            TimeModelScheduleRow = TimeModelScheduleTable.Rows.Find({TimeModelSequence, TimeModelScheduleDay})
            If TimeModelScheduleRow IsNot Nothing Then
                TimeModelScheduleSequence = TimeModelScheduleRow.Item("ZTLFDNR")
                TimeModelScheduleModelSequence = TimeModelScheduleRow.Item("ZTZMLFD")
                TimeModelScheduleDay = TimeModelScheduleRow.Item("ZTTAG")
                ' Only ZTAZ has a DBNull fallback; every other column below is copied as read.
                If TimeModelScheduleRow.Item("ZTAZ") IsNot DBNull.Value Then : TimeModelScheduleDailyHours = TimeModelScheduleRow.Item("ZTAZ")
                Else : TimeModelScheduleDailyHours = 0
                End If
                TimeModelScheduleAccountStart = TimeModelScheduleRow.Item("ZTAANF")
                TimeModelScheduleAccountEnd = TimeModelScheduleRow.Item("ZTAEND")
                TimeModelScheduleStart = TimeModelScheduleRow.Item("ZTANF")
                tZTEND = TimeModelScheduleRow.Item("ZTEND")
                TimeModelScheduleCardStart = TimeModelScheduleRow.Item("ZTKARANF")
                tZTKAREND = TimeModelScheduleRow.Item("ZTKAREND")
                TimeModelSchedulePeriod1Type = TimeModelScheduleRow.Item("ZTP1TYP")
                TimeModelSchedulePeriod1Start = TimeModelScheduleRow.Item("ZTP1ANF")
                tZTP1END = TimeModelScheduleRow.Item("ZTP1END")
                TimeModelSchedulePeriod1Total = TimeModelScheduleRow.Item("ZTP1GES")
                TimeModelSchedulePeriod2Type = TimeModelScheduleRow.Item("ZTP2TYP")
                TimeModelSchedulePeriod2Start = TimeModelScheduleRow.Item("ZTP2ANF")
                tZTP2END = TimeModelScheduleRow.Item("ZTP2END")
                TimeModelSchedulePeriod2Total = TimeModelScheduleRow.Item("ZTP2GES")
                TimeModelSchedulePeriod3Type = TimeModelScheduleRow.Item("ZTP3TYP")
                TimeModelSchedulePeriod3Start = TimeModelScheduleRow.Item("ZTP3ANF")
                tZTP3END = TimeModelScheduleRow.Item("ZTP3END")
                TimeModelSchedulePeriod3Total = TimeModelScheduleRow.Item("ZTP3GES")
            Else
                ' On a miss every schedule value is zeroed, but TimeModelScheduleSequence and
                ' TimeModelScheduleDay keep their values. The function still returns True, so a
                ' day without a schedule row appears to callers as zero hours and zero times.
                TimeModelScheduleModelSequence = 0
                TimeModelScheduleDailyHours = 0
                TimeModelScheduleAccountStart = 0
                TimeModelScheduleAccountEnd = 0
                TimeModelScheduleStart = 0
                tZTEND = 0
                TimeModelScheduleCardStart = 0
                tZTKAREND = 0
                TimeModelSchedulePeriod1Type = 0
                TimeModelSchedulePeriod1Start = 0
                tZTP1END = 0
                TimeModelSchedulePeriod1Total = 0
                TimeModelSchedulePeriod2Type = 0
                TimeModelSchedulePeriod2Start = 0
                tZTP2END = 0
                TimeModelSchedulePeriod2Total = 0
                TimeModelSchedulePeriod3Type = 0
                TimeModelSchedulePeriod3Start = 0
                tZTP3END = 0
                TimeModelSchedulePeriod3Total = 0
            End If
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodellTag_FIND: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZT_FIND = False
        End Try
    End Function
    Public Function tZT_UPDATE() As Boolean
        tZT_UPDATE = True
        Try
            SharedCommandBuilder = New OleDb.OleDbCommandBuilder(TimeModelScheduleAdapter)
            ' Saves changes to TimeModelScheduleTable. This relies on the key set by AddWithKey in
            ' tZT_OPEN.
            TimeModelScheduleAdapter.Update(TimeModelScheduleTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodellTag_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZT_UPDATE = False
        End Try
    End Function
    Public Function tZT_CLOSE() As Boolean
        tZT_CLOSE = True
        Try
            TimeModelScheduleCommand.Dispose()
            TimeModelScheduleAdapter.Dispose()
            TimeModelScheduleTable.Clear()
            TimeModelScheduleTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblZeitmodellTag_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tZT_CLOSE = False
        End Try
    End Function

    '###################################################################################
    'Tabelle: tblObjekte
    Public Function tOJ_OPEN() As Boolean
        ' Loads tblObjekte over MessageConnection. ObjectTable is cleared first, so each open
        ' replaces the previous contents.
        tOJ_OPEN = True
        Try
            ObjectTable.Clear()
            With ObjectCommand
                .Connection = MessageConnection
                .CommandText = "tblObjekte"
                .CommandType = CommandType.TableDirect
            End With
            ObjectAdapter.SelectCommand = ObjectCommand
            ' This routine does not request key information, unlike the time-model opens, so this
            ' fill by itself does not give ObjectTable a primary key.
            ObjectAdapter.Fill(ObjectTable)
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblObjekte_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tOJ_OPEN = False
        End Try
    End Function
    Public Function tOJ_CLOSE() As Boolean
        tOJ_CLOSE = True
        Try
            ObjectCommand.Dispose()
            ObjectAdapter.Dispose()
            ObjectTable.Clear()
            ObjectTable.Dispose()
        Catch ex As Exception : strPcERRMES = "QTMEXC10/Error tblObjekte_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tOJ_CLOSE = False
        End Try
    End Function


    End Class
