Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class Database

#Region "Transaction"

#Region "Urlaubsantrag"

    ''' <summary>
    ''' Looks up one leave request by LeaveRequestSequence, the single-column primary key of
    ''' LeaveRequestTable. The table must already be filled with its key schema, or Rows.Find
    ''' throws and the method reports the error and returns False. On a hit every column is copied
    ''' into the shared fields for the caller to read. A True result only means no exception
    ''' occurred: a miss is signalled by resetting LeaveRequestSequence, and the other fields
    ''' keep the values they had before.
    ''' </summary>
    Public Function tUA_FIND() As Boolean
        Try
            LeaveRequestRow = LeaveRequestTable.Rows.Find(New Object() {LeaveRequestSequence})

            If Not LeaveRequestRow Is Nothing Then
                tUAMANR = LeaveRequestRow("UAMANR").ToString
                tUASTORT = LeaveRequestRow("UASTORT").ToString
                LeaveRequestPersonNumber = LeaveRequestRow("UAPNNR").ToString
                ' Datumsfelder als yyyyMMdd, leere als 0. CByte throws on a NULL cell or a value
                ' outside 0 to 255; the fields assigned before it stay set while the method returns False.
                tUAVONDAT = If(IsDBNull(LeaveRequestRow("UAVONDAT")), 0, CLng(Format(LeaveRequestRow("UAVONDAT"), "yyyyMMdd")))
                tUAVONTYP = CByte(LeaveRequestRow("UAVONTYP"))
                tUABISDAT = If(IsDBNull(LeaveRequestRow("UABISDAT")), 0, CLng(Format(LeaveRequestRow("UABISDAT"), "yyyyMMdd")))
                tUABISTYP = CByte(LeaveRequestRow("UABISTYP"))
                tUAURLTYP = CByte(LeaveRequestRow("UAURLTYP"))
                tUASTATUS = CByte(LeaveRequestRow("UASTATUS"))
                LeaveRequestCreatedDate = If(IsDBNull(LeaveRequestRow("UAERFDAT")), 0, CLng(Format(LeaveRequestRow("UAERFDAT"), "yyyyMMdd")))
                tUABEARBDAT = If(IsDBNull(LeaveRequestRow("UABEARBDAT")), 0, CLng(Format(LeaveRequestRow("UABEARBDAT"), "yyyyMMdd")))
                tUAGENDAT = If(IsDBNull(LeaveRequestRow("UAGENDAT")), 0, CLng(Format(LeaveRequestRow("UAGENDAT"), "yyyyMMdd")))
                tUAABGELDAT = If(IsDBNull(LeaveRequestRow("UAABGELDAT")), 0, CLng(Format(LeaveRequestRow("UAABGELDAT"), "yyyyMMdd")))
                tUALOESCH = If(IsDBNull(LeaveRequestRow("UALOESCH")), 0, CLng(Format(LeaveRequestRow("UALOESCH"), "yyyyMMdd")))
                tUABEMERK = LeaveRequestRow("UABEMERK").ToString
            Else
                ' Callers can test the sequence for 0 afterwards to tell a missing row from a
                ' found one.
                LeaveRequestSequence = 0
            End If

            Return True

        Catch Excep As Exception
            ' The message joins the exception text, the last 50 characters of the stack trace and
            ' the exception source, separated by line feeds. Right returns the whole trace when it
            ' is shorter, so a 30-character trace is shown in full, while a 200-character trace is
            ' cut to characters 151 to 200. The same message pattern is used in every method
            ' below.
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_FIND: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes all pending inserts, edits and deletes of LeaveRequestTable back to the database.
    ''' Update works row by row using each row's RowState and accepts each row it writes. If one row
    ''' fails, the exception stops the loop: rows already written stay written and the rest stay
    ''' pending, so a later call retries only those.
    ''' </summary>
    Public Function tUA_UPDATE() As Boolean

        Try

            ' The builder generates the INSERT, UPDATE and DELETE statements from the adapter's
            ' select command when Update runs, and those statements need the key column in the
            ' selected data. The shared field then refers to this adapter's builder.
            SharedCommandBuilder = New OleDbCommandBuilder(Me.LeaveRequestAdapter)
            '3. Update - the adapter writes the DataTable back to the table
            Me.LeaveRequestAdapter.Update(Me.LeaveRequestTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_UPDATE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 51) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Releases the command and adapter of the leave-request table and empties its DataTable.
    ''' Clearing drops any rows not yet saved, so tUA_UPDATE must run first if changes are to be
    ''' kept.
    ''' </summary>
    Public Function tUA_CLOSE() As Boolean
        Try
            LeaveRequestCommand.Dispose()
            LeaveRequestAdapter.Dispose()
            LeaveRequestTable.Clear()
            LeaveRequestTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same teardown for the leave-request detail command, adapter and table. It leaves
    ''' LeaveRequestTable untouched, so the two sets can be closed independently.
    ''' </summary>
    Public Function tUA_CLOSE_SQL() As Boolean
        Try
            LeaveRequestDetailCommand.Dispose()
            LeaveRequestDetailAdapter.Dispose()
            LeaveRequestDetailTable.Clear()
            LeaveRequestDetailTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_CLOSE_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region 'Urlaubsantrag

#Region "tblAbteilung"


    ''' <summary>
    ''' Loads the whole tblAbteilung table through FileConnection into DepartmentTable. tAB_FIND then
    ''' searches that table and tAB_UPDATE writes it back.
    ''' </summary>
    Public Function tAB_OPEN() As Boolean

        Try

            With Me.DepartmentCommand
                .Connection = Me.FileConnection
                .CommandText = "tblAbteilung"
                ' TableDirect makes the command text a table name rather than a query, so every
                ' row and column of the table is read.
                .CommandType = CommandType.TableDirect

            End With

            With Me.DepartmentAdapter
                .SelectCommand = Me.DepartmentCommand
            End With

            '3. Fill Dataset 
            Me.DepartmentAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' AddWithKey copies the table's primary key into DepartmentTable, which tAB_FIND relies
            ' on: Rows.Find throws MissingPrimaryKeyException on a table without a key. Fill opens
            ' FileConnection if it is closed and closes it again afterwards. Because a key is
            ' present and the table is not cleared, a second fill merges rows with matching keys
            ' instead of adding duplicates.
            Me.DepartmentAdapter.Fill(Me.DepartmentTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilungen_OPEN: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills DepartmentDetailTable from the command CRECOMM returns for strPcSQL, strPcMANR and
    ''' strPcSTORT, so all three shared fields must be set before the call. The adapter is not set
    ''' to AddWithKey and the table is not cleared, so unless the table already carries a key, a
    ''' repeated call appends the new rows after the old ones.
    ''' </summary>
    Public Function tAB_OPEN_SQL() As Boolean

        DepartmentDetailCommand = Me.CRECOMM(strPcSQL, strPcMANR, strPcSTORT)

        Try

            With Me.DepartmentDetailAdapter
                .SelectCommand = DepartmentDetailCommand
            End With

            Me.DepartmentDetailAdapter.Fill(DepartmentDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilungen_OPEN_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Public Function tAB_FIND() As Boolean
        Try

            ' The three values must be given in the same order as the key columns of tblAbteilung.
            ' The key exists only after tAB_OPEN has filled the table with AddWithKey.
            DepartmentRow = DepartmentTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, DepartmentNumber})

            If Not DepartmentRow Is Nothing Then
                ' CStr on a NULL ABBEZ cell throws InvalidCastException, which ends in the error
                ' box and a False result.
                DepartmentDescription = CStr(DepartmentRow("ABBEZ"))

            Else
                ' A miss still returns True. Callers get the placeholder text instead of a name
                ' and can display it without checking for a missing row.
                DepartmentDescription = "F E H L T"
            End If

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilung_FIND: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes changes made to DepartmentTable back through a builder bound to DepartmentAdapter. The
    ''' builder needs the select command that tAB_OPEN assigns to the adapter, so that method must
    ''' have run first.
    ''' </summary>
    Public Function tAB_UPDATE() As Boolean

        Try

            SharedCommandBuilder = New OleDbCommandBuilder(Me.DepartmentAdapter)
            '3. Update - the adapter writes the DataTable back to the table
            Me.DepartmentAdapter.Update(Me.DepartmentTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilung_UPDATE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Disposes the command and adapter of tblAbteilung and empties DepartmentTable. Unsaved rows are
    ''' lost, so tAB_UPDATE comes first when changes must be kept.
    ''' </summary>
    Public Function tAB_CLOSE() As Boolean
        Try
            DepartmentCommand.Dispose()
            DepartmentAdapter.Dispose()
            DepartmentTable.Clear()
            DepartmentTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilung_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tears down the detail set filled by tAB_OPEN_SQL. DepartmentTable and its adapter stay open.
    ''' </summary>
    Public Function tABF_CLOSE() As Boolean
        Try
            DepartmentDetailCommand.Dispose()
            DepartmentDetailAdapter.Dispose()
            DepartmentDetailTable.Clear()
            DepartmentDetailTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblAbteilung_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region 'tblAbteilung

#Region "ttmpAnwesendTag"

    ''' <summary>
    ''' Reloads the whole ttmpAnwesendTag table through conTMP. That connection is separate from
    ''' FileConnection, which the tblAbteilung and tblEinsatzplan tables use.
    ''' </summary>
    Public Function tAT_OPEN() As Boolean
        Try

            ' Fill with a key merges into existing rows and never removes any. Clearing first
            ' makes a reopen hold only the current table contents, so rows deleted in the database
            ' since the last fill do not linger. Unsaved changes are discarded here too.
            Me.DailyAttendanceTable.Clear()

            With Me.DailyAttendanceCommand
                .Connection = Me.conTMP
                .CommandText = "ttmpAnwesendTag"
                .CommandType = CommandType.TableDirect

            End With

            With Me.DailyAttendanceAdapter
                .SelectCommand = Me.DailyAttendanceCommand
            End With

            '3. Fill Dataset
            Me.DailyAttendanceAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' The key read here is what tAT_FIND needs for its single-value Rows.Find.
            Me.DailyAttendanceAdapter.Fill(Me.DailyAttendanceTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesend_OPEN: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Fills DailyAttendanceDetailTable from the command CRECOMM_TMP returns for strPcSQL alone, so
    ''' strPcSQL must hold the query before the call. Unlike DailyAttendanceTable in tAT_OPEN, this
    ''' table is not cleared first.
    ''' </summary>
    Public Function tAT_OPEN_SQL() As Boolean

        DailyAttendanceDetailCommand = Me.CRECOMM_TMP(strPcSQL)
        Try
            With Me.DailyAttendanceDetailAdapter
                .SelectCommand = DailyAttendanceDetailCommand
            End With

            Me.DailyAttendanceDetailAdapter.Fill(Me.DailyAttendanceDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesenheit_OPEN_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#Region "ttmpAnwesendTag"

    Public Function tAT_FIND() As Boolean
        Try
            ' Passing one value works only while the primary key has a single column; with a
            ' composite key, Find throws ArgumentException and the method returns False. True does
            ' not mean a row was found: DailyAttendanceRow is Nothing on a miss, and the caller
            ' must check it before reading columns.
            Me.DailyAttendanceRow = DailyAttendanceTable.Rows.Find(Me.DailyAttendancePersonNumber)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesenheitTag_FIND: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends DailyAttendanceTable back to ttmpAnwesendTag. Rows added or edited since tAT_OPEN
    ''' become inserts and updates, and rows marked with Delete become deletes. Rows dropped by
    ''' Clear are never sent, because clearing leaves no deleted rows behind.
    ''' </summary>
    Public Function tAT_UPDATE() As Boolean

        Try

            SharedCommandBuilder = New OleDbCommandBuilder(Me.DailyAttendanceAdapter)
            '3. Update - the adapter writes the DataTable back to the table
            Me.DailyAttendanceAdapter.Update(Me.DailyAttendanceTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendTag_UPDATE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Releases the daily attendance command and adapter and empties the table. Any changes not yet
    ''' sent by tAT_UPDATE are lost.
    ''' </summary>
    Public Function tAT_CLOSE() As Boolean
        Try
            DailyAttendanceCommand.Dispose()
            DailyAttendanceAdapter.Dispose()
            DailyAttendanceTable.Clear()
            DailyAttendanceTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendTag_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tears down only the detail set filled by tAT_OPEN_SQL, so DailyAttendanceTable stays usable.
    ''' </summary>
    Public Function tAT_CLOSE_SQL() As Boolean
        Try
            DailyAttendanceDetailCommand.Dispose()
            DailyAttendanceDetailAdapter.Dispose()
            DailyAttendanceDetailTable.Clear()
            DailyAttendanceDetailTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendTag_SQL_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region 'ttmpAnwesend Tag

#End Region '>> ttmpAnwesendTag

#Region "ttmpAnwesendKorrektur"

    ''' <summary>
    ''' Loads ttmpAnwesendKorrektur through conTMP into AttendanceCorrectionTable with its key. Unlike tAT_OPEN
    ''' it does not clear the table first, so a reopen merges incoming rows into those already held.
    ''' </summary>
    Public Function tAK_OPEN() As Boolean
        Try
            With Me.AttendanceCorrectionCommand
                .Connection = Me.conTMP
                .CommandText = "ttmpAnwesendKorrektur"
                .CommandType = CommandType.TableDirect

            End With

            With Me.AttendanceCorrectionAdapter
                .SelectCommand = Me.AttendanceCorrectionCommand
            End With

            '3. Fill Dataset
            Me.AttendanceCorrectionAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Me.AttendanceCorrectionAdapter.Fill(Me.AttendanceCorrectionTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendKorrektur_OPEN: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses whatever command is already in AttendanceCorrectionDetailCommand; it is not built here, so it must
    ''' be assigned before the call. AttendanceCorrectionDetailTable is cleared first, so each call leaves only
    ''' the result of the latest query.
    ''' </summary>
    Public Function tAK_OPEN_SQL() As Boolean
        Try
            Me.AttendanceCorrectionDetailTable.Clear()
            With Me.AttendanceCorrectionDetailAdapter
                .SelectCommand = AttendanceCorrectionDetailCommand
            End With

            Me.AttendanceCorrectionDetailAdapter.Fill(Me.AttendanceCorrectionDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesenheitKorrektur_OPEN_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Public Function tAK_UPDATE() As Boolean

        Try

            ' The shared builder field now refers to this adapter's builder, replacing the one set
            ' by any earlier UPDATE method.
            SharedCommandBuilder = New OleDbCommandBuilder(Me.AttendanceCorrectionAdapter)
            '3. Update - the adapter writes the DataTable back to the table
            Me.AttendanceCorrectionAdapter.Update(Me.AttendanceCorrectionTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendKorrektur_UPDATE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Releases the correction table's command and adapter and empties AttendanceCorrectionTable. Pending
    ''' changes are dropped unless tAK_UPDATE ran first.
    ''' </summary>
    Public Function tAK_CLOSE() As Boolean
        Try
            AttendanceCorrectionCommand.Dispose()
            AttendanceCorrectionAdapter.Dispose()
            AttendanceCorrectionTable.Clear()
            AttendanceCorrectionTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendKorrektur_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region ' >>ttmpAnwesendKorrektur

#Region "ttmpAnwesendMonat"

    ''' <summary>
    ''' Loads ttmpAnwesendMonat through conTMP the same way as tAK_OPEN, merging into
    ''' MonthlyAttendanceTable by key without clearing it first.
    ''' </summary>
    Public Function tAM_OPEN() As Boolean
        Try
            With Me.MonthlyAttendanceCommand
                .Connection = Me.conTMP
                .CommandText = "ttmpAnwesendMonat"
                .CommandType = CommandType.TableDirect

            End With

            With Me.MonthlyAttendanceAdapter
                .SelectCommand = Me.MonthlyAttendanceCommand
            End With

            '3. Fill Dataset
            Me.MonthlyAttendanceAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Me.MonthlyAttendanceAdapter.Fill(Me.MonthlyAttendanceTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesend_OPEN: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds its command with CRECOMM_TMP from strPcSQL and appends to
    ''' MonthlyAttendanceDetailTable. strPcSQL is shared with tAT_OPEN_SQL, so the query must be set
    ''' again before each call.
    ''' </summary>
    Public Function tAM_OPEN_SQL() As Boolean

        MonthlyAttendanceDetailCommand = Me.CRECOMM_TMP(strPcSQL)
        Try
            With Me.MonthlyAttendanceDetailAdapter
                .SelectCommand = MonthlyAttendanceDetailCommand
            End With

            Me.MonthlyAttendanceDetailAdapter.Fill(Me.MonthlyAttendanceDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesenheit_OPEN_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Public Function tAM_UPDATE() As Boolean

        Try

            ' Update depends on the select command tAM_OPEN assigned, so the monthly table must
            ' have been opened first.
            SharedCommandBuilder = New OleDbCommandBuilder(Me.MonthlyAttendanceAdapter)
            '3. Update - the adapter writes the DataTable back to the table
            Me.MonthlyAttendanceAdapter.Update(Me.MonthlyAttendanceTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendMonat_UPDATE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Releases the monthly attendance command and adapter and empties the table. Unsaved changes
    ''' are dropped unless tAM_UPDATE ran first.
    ''' </summary>
    Public Function tAM_CLOSE() As Boolean
        Try
            MonthlyAttendanceCommand.Dispose()
            MonthlyAttendanceAdapter.Dispose()
            MonthlyAttendanceTable.Clear()
            MonthlyAttendanceTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendMonat_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Tears down only the monthly detail set. MonthlyAttendanceTable and its adapter remain open.
    ''' </summary>
    Public Function tAM_CLOSE_SQL() As Boolean
        Try
            MonthlyAttendanceDetailCommand.Dispose()
            MonthlyAttendanceDetailAdapter.Dispose()
            MonthlyAttendanceDetailTable.Clear()
            MonthlyAttendanceDetailTable.Dispose()

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error ttmpAnwesendMonat_SQL_CLOSE: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region '>> ttmpAnwesendMonat

#Region "tblEinsatzplan"

    ''' <summary>
    ''' Loads the full tblEinsatzplan table through FileConnection into ShiftPlanTable, with its key
    ''' schema so the rows can be found by key.
    ''' </summary>
    Public Function tEP_OPEN() As Boolean
        Try
            With Me.ShiftPlanCommand
                .Connection = Me.FileConnection
                .CommandText = "tblEinsatzplan"
                .CommandType = CommandType.TableDirect

            End With

            With Me.ShiftPlanAdapter
                .SelectCommand = Me.ShiftPlanCommand
            End With

            Me.ShiftPlanAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Me.ShiftPlanAdapter.Fill(Me.ShiftPlanTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_OPEN: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' As with tAK_OPEN_SQL, the command in ShiftPlanDetailCommand must be assigned beforehand. The
    ''' table is cleared first, so only the latest result remains.
    ''' </summary>
    Public Function tEP_OPEN_SQL() As Boolean
        Try

            ShiftPlanDetailTable.Clear()
            With Me.ShiftPlanDetailAdapter
                .SelectCommand = ShiftPlanDetailCommand
            End With

            Me.ShiftPlanDetailAdapter.Fill(Me.ShiftPlanDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_OPEN_SQL: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds its command from six shared fields: strPcSQL, strPcMANR, strPcSTORT, PersonNumber,
    ''' lngPcANFDAT and lngPcENDDAT, so all must be set before the call. ShiftPlanExtraDetailTable
    ''' is not cleared, so the results of repeated calls accumulate unless the table carries a key.
    ''' </summary>
    Public Function tEP_OPEN_SQL2() As Boolean

        ShiftPlanExtraDetailCommand = Me.CRECOMM(strPcSQL, strPcMANR, strPcSTORT, PersonNumber, lngPcANFDAT, lngPcENDDAT)
        Try
            With Me.ShiftPlanExtraDetailAdapter
                .SelectCommand = ShiftPlanExtraDetailCommand
            End With

            '3. Fill Dataset 
            Me.ShiftPlanExtraDetailAdapter.Fill(Me.ShiftPlanExtraDetailTable)

            Return True
        Catch Excep As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_OPEN_SQL2: " + Excep.Message + vbLf + "Reason: " + Right(Excep.StackTrace, 50) + vbLf + "Source: " + Excep.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region ' >> TEP

#End Region 'Transaction

End Class
