Imports System.Data.OleDb
Imports System.IO


Partial Public Class Database

#Region "Properties, CommandText and DataAdapter"

    ''' <summary>
    ''' The shared database set up with strCONFIL. CRECOMM commands and the order and country tables
    ''' all run through it. DB_OPEN never opens it, so each Fill opens it and closes it again,
    ''' because Fill does this for a closed connection.
    ''' </summary>
    Public FileConnection As New OleDbConnection
    ''' <summary>
    ''' Connection to the QTMMES database. DB_OPEN opens it and leaves it open, so the message and
    ''' caption fills run on a connection that is already open and leave it open.
    ''' </summary>
    Public MessageConnection As New OleDbConnection
    ''' <summary>
    ''' Connection to the QTMTMP database. Only commands built by CRECOMM_TMP use it.
    ''' </summary>
    Public conTMP As New OleDbConnection

    '//////// tblMessage //////////////////////////
    Private _messageCommand As New OleDbCommand
    ''' <summary>
    ''' Reads tblMessage as a whole table through MessageConnection, using TableDirect and not a
    ''' SELECT text.
    ''' </summary>
    Private _messageAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Holds tblMessage. tMES_OPEN empties it before every fill.
    ''' </summary>
    Private _mesTable As New DataTable
    '//////// tblCaption //////////////////////////
    Private _captionCommand As New OleDbCommand
    ''' <summary>
    ''' Reads tblCaption, also through MessageConnection, so it depends on DB_OPEN having opened
    ''' that connection.
    ''' </summary>
    Private _captionAdapter As New OleDbDataAdapter
    Private _captionTable As New DataTable
    '//////// tblLand /////////////////////////////
    Private CountryCommand As New OleDbCommand
    Private CountryAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Holds tblLand with the primary key that AddWithKey adds. Because of that key, a repeated
    ''' tLD_OPEN refreshes rows that have the same key instead of adding copies.
    ''' </summary>
    Private CountryTable As New DataTable
    ''' <summary>
    ''' Each table gets a matching command, adapter and DataTable, in the same pattern as the
    ''' message, caption and country fields.
    ''' </summary>
    Private BundeslandCommand As New OleDbCommand
    Private BundeslandAdapter As New OleDbDataAdapter
    Private BundeslandTable As New DataTable
    Private MenuCommand As New OleDbCommand
    Private MenuAdapter As New OleDbDataAdapter
    Private MenuTable As New DataTable
    Private ObjectCommand As New OleDbCommand
    Private ObjectAdapter As New OleDbDataAdapter
    Private ObjectTable As New DataTable
    Private _parameterCommand As New OleDbCommand
    Private _parameterAdapter As New OleDbDataAdapter
    Private _parameterTable As New DataTable
    Private _bookingCommand As New OleDbCommand
    Private _bookingAdapter As New OleDbDataAdapter
    Private _bookingTable As New DataTable
    Private _bookingPositionCommand As New OleDbCommand
    Private _bookingPositionAdapter As New OleDbDataAdapter
    Private _bookingPositionTable As New DataTable
    Private SettingCommand As New OleDbCommand
    Private SettingAdapter As New OleDbDataAdapter
    Private SettingTable As New DataTable
    Private _workPlanCommand As New OleDbCommand
    Private _workPlanAdapter As New OleDbDataAdapter
    Private _workPlanTable As New DataTable
    Private AttendanceCorrectionCommand As New OleDbCommand
    Private AttendanceCorrectionAdapter As New OleDbDataAdapter
    Private AttendanceCorrectionTable As New DataTable
    Private AttendanceCorrectionDetailCommand As New OleDbCommand
    Private AttendanceCorrectionDetailAdapter As New OleDbDataAdapter
    Private AttendanceCorrectionDetailTable As New DataTable
    Private MonthlyAttendanceCommand As New OleDbCommand
    Private MonthlyAttendanceAdapter As New OleDbDataAdapter
    Private MonthlyAttendanceTable As New DataTable
    Private MonthlyAttendanceDetailCommand As New OleDbCommand
    Private MonthlyAttendanceDetailAdapter As New OleDbDataAdapter
    Private MonthlyAttendanceDetailTable As New DataTable
    Private DailyAttendanceCommand As New OleDbCommand
    Private DailyAttendanceAdapter As New OleDbDataAdapter
    Private DailyAttendanceTable As New DataTable
    Private DailyAttendanceDetailCommand As New OleDbCommand
    Private DailyAttendanceDetailAdapter As New OleDbDataAdapter
    Private DailyAttendanceDetailTable As New DataTable
    Private MonthlyTotalCommand As New OleDbCommand
    Private MonthlyTotalAdapter As New OleDbDataAdapter
    Private MonthlyTotalTable As New DataTable
    Private DayPlanCommand As New OleDbCommand
    Private DayPlanAdapter As New OleDbDataAdapter
    Private DayPlanTable As New DataTable
    Private MonthlySummaryLogCommand As New OleDbCommand
    Private MonthlySummaryLogAdapter As New OleDbDataAdapter
    Private MonthlySummaryLogTable As New DataTable
    ''' <summary>
    ''' t0_OPEN_SQL runs whatever connection and command text the caller has put into this command.
    ''' Nothing in this class sets them up.
    ''' </summary>
    Private ExecuteCommand As New OleDbCommand
    Private GenericAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Fed only by GenericAdapter, whose MissingSchemaAction is left at its default. As a result
    ''' this table gets no primary key and cannot be searched with Rows.Find.
    ''' </summary>
    Private GenericTable As New DataTable
    Private DepartmentCommand As New OleDbCommand
    Private DepartmentAdapter As New OleDbDataAdapter
    Private DepartmentTable As New DataTable
    Private DepartmentDetailCommand As New OleDbCommand
    Private DepartmentDetailAdapter As New OleDbDataAdapter
    Private DepartmentDetailTable As New DataTable
    Private AccessControlCommand As New OleDbCommand
    Private AccessControlAdapter As New OleDbDataAdapter
    Private AccessControlTable As New DataTable
    Private AccessControlDetailCommand As New OleDbCommand
    Private AccessControlDetailAdapter As New OleDbDataAdapter
    Private AccessControlDetailTable As New DataTable
    '//////// tblAuftrag //////////////////////////
    Private OrderCommand As New OleDbCommand
    Private OrderAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Holds tblAuftrag with a three-column primary key. tAU_FIND searches it by that key and
    ''' tAU_UPDATE writes its changes back.
    ''' </summary>
    Private OrderTable As New DataTable
    Private OrderDetailCommand As New OleDbCommand
    Private OrderDetailAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Holds the result of whatever strPcSQL names. It is filled without a key, so only positional
    ''' or filtered access works on it.
    ''' </summary>
    Public OrderDetailTable As New DataTable
    Private BookingCalendarCommand As New OleDbCommand
    Private BookingCalendarAdapter As New OleDbDataAdapter
    Public BookingCalendarTable As New DataTable
    Private BookingCalendarDetailCommand As New OleDbCommand
    Private BookingCalendarDetailAdapter As New OleDbDataAdapter
    Private BookingCalendarDetailTable As New DataTable
    Private BookingItemCommand As New OleDbCommand
    Private BookingItemAdapter As New OleDbDataAdapter
    Private BookingItemTable As New DataTable
    Private BookingItemSqlCommand As New OleDbCommand
    Private BookingItemSqlAdapter As New OleDbDataAdapter
    Private BookingItemSqlTable As New DataTable
    Private BookingCodeCommand As New OleDbCommand
    Private BookingCodeAdapter As New OleDbDataAdapter
    Private BookingCodeTable As New DataTable
    Private ShiftPlanCommand As New OleDbCommand
    Private ShiftPlanAdapter As New OleDbDataAdapter
    Private ShiftPlanTable As New DataTable
    Private ShiftPlanDetailCommand As New OleDbCommand
    Private ShiftPlanDetailAdapter As New OleDbDataAdapter
    Private ShiftPlanDetailTable As New DataTable
    Private ShiftPlanExtraDetailCommand As New OleDbCommand
    Private ShiftPlanExtraDetailAdapter As New OleDbDataAdapter
    Private ShiftPlanExtraDetailTable As New DataTable
    Private HolidayCommand As New OleDbCommand
    Private HolidayAdapter As New OleDbDataAdapter
    Private HolidayTable As New DataTable
    Private HolidayDetailCommand As New OleDbCommand
    Private HolidayDetailAdapter As New OleDbDataAdapter
    Private HolidayDetailTable As New DataTable
    Private PasswordCommand As New OleDbCommand
    Private PasswordAdapter As New OleDbDataAdapter
    Private PasswordTable As New DataTable
    Private PasswordDetailCommand As New OleDbCommand
    Private PasswordDetailAdapter As New OleDbDataAdapter
    Private PasswordDetailTable As New DataTable
    Private CostCenterCommand As New OleDbCommand
    Private CostCenterAdapter As New OleDbDataAdapter
    Private CostCenterTable As New DataTable
    Private CostCenterDetailCommand As New OleDbCommand
    Private CostCenterDetailAdapter As New OleDbDataAdapter
    Private CostCenterDetailTable As New DataTable
    Private LicenseCommand As New OleDbCommand
    Private LicenseAdapter As New OleDbDataAdapter
    Private LicenseTable As New DataTable
    Private ClientCommand As New OleDbCommand
    Private ClientAdapter As New OleDbDataAdapter
    Private ClientTable As New DataTable
    Private MonthlySummaryCommand As New OleDbCommand
    Private MonthlySummaryAdapter As New OleDbDataAdapter
    Private MonthlySummaryTable As New DataTable
    Private ProfileCommand As New OleDbCommand
    Private ProfileAdapter As New OleDbDataAdapter
    Public ProfileTable As New DataTable
    Private ProfileDetailCommand As New OleDbCommand
    Private ProfileDetailAdapter As New OleDbDataAdapter
    Private ProfileDetailTable As New DataTable
    Private PersonCommand As New OleDbCommand
    Private PersonAdapter As New OleDbDataAdapter
    Public PersonTable As New DataTable
    Private PersonDetailCommand As New OleDbCommand
    Private PersonDetailAdapter As New OleDbDataAdapter
    Public PersonDetailTable As New DataTable
    Private PersonNoteCommand As New OleDbCommand
    Private PersonNoteAdapter As New OleDbDataAdapter
    Private PersonNoteTable As New DataTable
    Private PersonnelCalendarCommand As New OleDbCommand
    Private PersonnelCalendarAdapter As New OleDbDataAdapter
    Private PersonnelCalendarTable As New DataTable
    Private PersonnelCalendarDetailCommand As New OleDbCommand
    Private PersonnelCalendarDetailAdapter As New OleDbDataAdapter
    Private PersonnelCalendarDetailTable As New DataTable
    Private ProtocolCommand As New OleDbCommand
    Private ProtocolAdapter As New OleDbDataAdapter
    Public ProtocolTable As New DataTable
    Private LocationCommand As New OleDbCommand
    Private LocationAdapter As New OleDbDataAdapter
    Private LocationTable As New DataTable
    Private TimeClockCommand As New OleDbCommand
    Private TimeClockAdapter As New OleDbDataAdapter
    Private TimeClockTable As New DataTable
    Private TimeClockDetailCommand As New OleDbCommand
    Private TimeClockDetailAdapter As New OleDbDataAdapter
    Private TimeClockDetailTable As New DataTable
    Private LeaveRequestCommand As New OleDbCommand
    Private LeaveRequestAdapter As New OleDbDataAdapter
    Public LeaveRequestTable As New DataTable
    Public LeaveRequestDetailCommand As New OleDbCommand
    Private LeaveRequestDetailAdapter As New OleDbDataAdapter
    Public LeaveRequestDetailTable As New DataTable
    Private TimeModelCommand As New OleDbCommand
    Private TimeModelAdapter As New OleDbDataAdapter
    Private TimeModelTable As New DataTable
    Private TimeModelDetailCommand As New OleDbCommand
    Private TimeModelDetailAdapter As New OleDbDataAdapter
    Private TimeModelDetailTable As New DataTable
    Private TimeModelScheduleCommand As New OleDbCommand
    Private TimeModelScheduleAdapter As New OleDbDataAdapter
    Private TimeModelScheduleTable As New DataTable
    Private TimeModelScheduleDetailCommand As New OleDbCommand
    Private TimeModelScheduleDetailAdapter As New OleDbDataAdapter
    Private TimeModelScheduleDetailTable As New DataTable

#End Region

    ''' <summary>
    ''' Builds the connection strings for the shared, local, message and temp databases, all from
    ''' the program paths and the licence key, and opens only the message database. It returns True
    ''' on success and False, after a message box, on any exception. If the lock check fails, it
    ''' ends the process and never returns.
    ''' </summary>
    Function DB_OPEN() As Boolean

        Dim stepTxt As String
        ' The True here is overwritten by the result of sevLockInit, which alone decides whether
        ' the program continues.
        Dim b As Boolean = True
        Dim tmpTxt As String = ""
        Dim errTxt = "Fehler beim Lesen des Lizenzschlüssels: "
        Dim errTxt01 = "Der Lizenzschlüssel ist falsch. Das Programm wird nun beendet."
        Dim errTxt02 = "Sie nutzen NORDEVIK seit über 25 Tagen ohne gültigen Lizenzschlüssel!"
        Dim errTxt03 = "Die Testzeit ist abgelaufen, das Programm wird nun beendet."
        Dim errTxt04 = "Der Lizenzschlüssel fehlt oder ist fehlerhaft. Das Programm wird nun beendet."
        Dim errTxt05 = "Die maximale Anzahl der Mitarbeiter wurde überschritten. Das Programm wird nun beendet."

        Try

            stepTxt = "OpenDB Anfang"
            ' This result is acted on only after the connection strings are set and the message
            ' database is open. An exception in between therefore still ends in the Catch and
            ' returns False.
            b = sevLockInit()

            strCONFIL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strPcBASEPATH
            ' The password is the licence key from its 15th character onward. For a 20-character
            ' key, Mid(key, 15, 6) returns characters 15 to 20. A key shorter than 14 characters
            ' gives Mid a negative length, so Mid throws and the Catch reports it.
            strCONFIL &= "; Jet OLEDB:Database Password=" & Mid(strLCKEY211, 15, Len(strLCKEY211) - 14)
            ' The local database is QTMLOC10.accdb in the program folder. It uses the same
            ' password as the shared one.
            strCONLOC = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.Combine(strPcPROGPATH, "QTMLOC10.accdb")
            strCONLOC &= "; Jet OLEDB:Database Password=" & Mid(strLCKEY211, 15, Len(strLCKEY211) - 14)
            ' The message and temp strings are copies of the local one with every "QTMLOC"
            ' replaced, so the file QTMLOC10.accdb becomes QTMMES10.accdb and QTMTMP10.accdb in
            ' the same folder with the same password.
            strCONMES = Replace(strCONLOC, "QTMLOC", "QTMMES")
            strCONTMP = Replace(strCONLOC, "QTMLOC", "QTMTMP")


            ' Only the connection strings are assigned here. FileConnection, LocalConnection and
            ' conTMP stay closed until a Fill or a caller opens them.
            FileConnection.ConnectionString = strCONFIL
            LocalConnection.ConnectionString = strCONLOC
            conTMP.ConnectionString = strCONTMP
            MessageConnection.ConnectionString = strCONMES


            ' This is the only connection opened here. A missing file or a wrong password shows up
            ' at this line as an exception and makes DB_OPEN return False.
            MessageConnection.Open() ' Datenbank öffnen



            If b = False Then
                ' Application.Exit only asks the open forms to close. The End that follows stops
                ' the process at once, so no caller sees a return value in this case.
                Application.Exit()
                End
            End If
            DB_OPEN = True

            stepTxt = "OpenDB_Ende"
        Catch ex As Exception
            ' Only the last 50 characters of the stack trace go into the message, next to the
            ' exception text and source. The same format is repeated in every Catch of this class.
            strPcERRMES = "QTMEXC10/Error OPEN_DB: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Builds a command on FileConnection from text with '?' placeholders, without running it.
    ''' Splitting on '?' gives one piece more than there are placeholders. For example, "UPDATE t
    ''' SET a=? WHERE b=?" splits into 3 pieces and needs exactly 2 values. Any other count throws
    ''' ArgumentException, which is not caught here and reaches the caller.
    ''' </summary>
    Function CRECOMM(ByVal commandText As String, ByVal ParamArray values As Object()) As OleDbCommand
        'This Function replaces OleDbCommand()

        'Define Name (CommandText)
        If commandText.Split("?"c).Count <> values.Length + 1 Then
            Throw New ArgumentException("Anzahl der Argumente passt nicht zur Anzahl der Parameter-Platzhalter im CommandText")
        End If

        ' The command is neither opened nor executed here. The caller runs it and must make sure
        ' FileConnection is open first.
        Dim ret As New OleDbCommand
        ret.CommandText = commandText

        'Verbindung unterscheiden !!!
        ret.Connection = FileConnection

        'Parameter hinzufügen
        For i = 0 To values.Length - 1
            ' OLE DB binds '?' placeholders by position, not by name. The names @a0, @a1 and so on
            ' only keep the parameters distinct, and values(0) always fills the first '?'.
            ' AddWithValue takes each parameter type from the .NET type of its value.
            ret.Parameters.AddWithValue("@a" & i, values(i))
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Works like CRECOMM, with the same placeholder check and positional parameters, but binds the
    ''' command to conTMP.
    ''' </summary>
    Function CRECOMM_TMP(ByVal commandText As String, ByVal ParamArray values As Object()) As OleDbCommand
        'This Function replaces OleDbCommand()

        'Define Name (CommandText)
        If commandText.Split("?"c).Count <> values.Length + 1 Then
            Throw New ArgumentException("Anzahl der Argumente passt nicht zur Anzahl der Parameter-Platzhalter im CommandText")
        End If

        Dim ret As New OleDbCommand
        ret.CommandText = commandText

        'Verbindung unterscheiden !!!
        ret.Connection = conTMP

        'Parameter hinzufügen
        For i = 0 To values.Length - 1
            ret.Parameters.AddWithValue("@a" & i, values(i))
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Works like CRECOMM, with the same placeholder check and positional parameters, but binds the
    ''' command to conFIL_LCK.
    ''' </summary>
    Function CRECOMM_LCK(ByVal commandText As String, ByVal ParamArray values As Object()) As OleDbCommand
        'This Function replaces OleDbCommand()

        'Define Name (CommandText)
        If commandText.Split("?"c).Count <> values.Length + 1 Then
            Throw New ArgumentException("Anzahl der Argumente passt nicht zur Anzahl der Parameter-Platzhalter im CommandText")
        End If

        Dim ret As New OleDbCommand
        ret.CommandText = commandText

        'Verbindung unterscheiden !!!
        ret.Connection = conFIL_LCK

        'Parameter hinzufügen
        For i = 0 To values.Length - 1
            ret.Parameters.AddWithValue("@a" & i, values(i))
        Next

        Return ret

    End Function

    ''' <summary>
    ''' Fills GenericTable from ExecuteCommand, which must already carry its connection and text. It
    ''' returns False after showing the error.
    ''' </summary>
    Function t0_OPEN_SQL() As Boolean
        Try
            GenericAdapter.SelectCommand = ExecuteCommand
            ' GenericTable is not cleared here and has no key, so each call appends its rows to
            ' whatever the table already holds.
            GenericAdapter.Fill(GenericTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error t0_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reloads tblMessage from the message database into _mesTable. It needs DB_OPEN to have run so
    ''' that MessageConnection has its connection string.
    ''' </summary>
    Function tMES_OPEN() As Boolean
        ' Clearing first makes a second call replace the rows instead of adding to them.
        _mesTable.Clear()

        Try
            With _messageCommand
                .Connection = MessageConnection
                .CommandText = "tblMessage"
                .CommandType = CommandType.TableDirect
            End With

            With _messageAdapter
                .SelectCommand = _messageCommand
            End With
            ' AddWithKey copies the primary key from the tblMessage schema into _mesTable, which
            ' lets rows be found by key.
            _messageAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            _messageAdapter.Fill(_mesTable)
            Return True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMessage_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads tblCaption from the message database. Unlike tMES_OPEN, it does not clear the table
    ''' first and relies on the key from AddWithKey to refresh existing rows on a repeated call.
    ''' </summary>
    Function tCA_OPEN() As Boolean

        Try
            With _captionCommand
                .Connection = MessageConnection
                .CommandText = "tblCaption"
                .CommandType = CommandType.TableDirect
            End With

            With _captionAdapter
                .SelectCommand = _captionCommand
            End With
            _captionAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            _captionAdapter.Fill(_captionTable)
            Return True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblCaption_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Disposes the order command and adapter, then empties and disposes OrderTable. It belongs
    ''' after the last tAU_FIND or tAU_UPDATE, since both use these objects.
    ''' </summary>
    Function tAU_CLOSE() As Boolean

        Try
            OrderCommand.Dispose()
            OrderAdapter.Dispose()
            OrderTable.Clear()
            OrderTable.Dispose()
            tAU_CLOSE = True


        Catch ex As Exception

            strPcERRMES = "QTMEXC10/Error tblAuftrag_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks up one order by company, location and order number, and copies its fields into the
    ''' shared variables. A miss resets all of them, leaving tAUNR empty, so an empty tAUNR
    ''' afterwards means no order was found.
    ''' </summary>
    Function tAU_FIND() As Boolean

        Try
            ' The key order must match the primary key columns that tAU_OPEN loads with
            ' AddWithKey. Rows.Find on a table without a key throws, so tAU_OPEN has to run first.
            ' tAUNR is both part of the search key and one of the outputs.
            OrderRow = OrderTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, tAUNR})
            If Not OrderRow Is Nothing Then
                tAUNR = OrderRow("AUNR").ToString
                OrderDescription = OrderRow("AUBEZ").ToString
                tAUBEMERK = OrderRow("AUBEMERK").ToString
                ' CDate on DBNull would throw, so empty date columns are turned into Nothing
                ' before the conversion.
                If OrderRow("AUTRANSDAT") Is DBNull.Value Then
                    tAUTRANSDAT = Nothing
                Else
                    tAUTRANSDAT = CDate(OrderRow("AUTRANSDAT"))
                End If
                If OrderRow("AUERFDAT") Is DBNull.Value Then
                    tAUERFDAT = Nothing
                Else
                    tAUERFDAT = CDate(OrderRow("AUERFDAT"))
                End If
                tAUERLEDIGT = CBool(OrderRow("AUERLEDIGT"))
            Else
                tAUNR = ""
                OrderDescription = ""
                tAUBEMERK = ""
                tAUTRANSDAT = Nothing
                tAUERFDAT = Nothing
                tAUERLEDIGT = False
            End If
            tAU_FIND = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAuftrag_FIND: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Disposes the command and adapter of the strPcSQL query, then empties and disposes
    ''' OrderDetailTable.
    ''' </summary>
    Function tAU_CLOSE_SQL() As Boolean

        Try
            OrderDetailCommand.Dispose()
            OrderDetailAdapter.Dispose()
            OrderDetailTable.Clear()
            OrderDetailTable.Dispose()
            Return True


        Catch ex As Exception

            strPcERRMES = "QTMEXC10/Error tblAuftrag_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reloads the whole of tblAuftrag from the shared database into OrderTable. It returns False
    ''' after showing the error.
    ''' </summary>
    Function tAU_OPEN() As Boolean

        Try
            ' Clearing first drops rows from an earlier load, including any changes that were not
            ' yet written back by tAU_UPDATE.
            OrderTable.Clear()
            With OrderCommand
                .Connection = FileConnection
                .CommandText = "tblAuftrag"
                .CommandType = CommandType.TableDirect
            End With
            With OrderAdapter
                .SelectCommand = OrderCommand
            End With
            ' AddWithKey gives OrderTable the primary key that Rows.Find in tAU_FIND and the
            ' command builder in tAU_UPDATE both rely on.
            OrderAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            OrderAdapter.Fill(OrderTable)
            tAU_OPEN = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAuftrag_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads into OrderDetailTable what the query in strPcSQL selects, through FileConnection, with
    ''' the profile's company and location (strPcMANR, strPcSTORT) as its two '?' values. The caller
    ''' must set strPcSQL before calling. The result has no primary key because AddWithKey is not set
    ''' here.
    ''' </summary>
    Function tAU_OPEN_SQL() As Boolean

        Try
            ' Clearing first makes each call show only the latest result.
            OrderDetailTable.Clear()
            OrderDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)
            With OrderDetailAdapter
                .SelectCommand = OrderDetailCommand
            End With
            OrderDetailAdapter.Fill(OrderDetailTable)
            tAU_OPEN_SQL = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAuftrag_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the pending changes in OrderTable back to tblAuftrag. It returns False after showing
    ''' the error.
    ''' </summary>
    Function tAU_UPDATE() As Boolean
        Try
            ' The builder attaches itself to OrderAdapter and generates the INSERT, UPDATE and
            ' DELETE statements from the select command and the table key. The reference is kept
            ' in SharedCommandBuilder, and a new builder is made on every call.
            SharedCommandBuilder = New OleDbCommandBuilder(OrderAdapter)
            ' Update sends one statement for each Added, Modified or Deleted row and accepts the
            ' changes of each row that succeeds. A failing row raises an exception, which is
            ' caught below, and rows already written stay written.
            OrderAdapter.Update(OrderTable)
            tAU_UPDATE = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAuftrag_UPDATE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads tblLand from the shared database into CountryTable with its key. It does not clear the
    ''' table first and relies on that key for a repeated load.
    ''' </summary>
    Function tLD_OPEN() As Boolean

        Try
            With CountryCommand
                .Connection = FileConnection
                .CommandText = "tblLand"
                .CommandType = CommandType.TableDirect
            End With
            With CountryAdapter
                .SelectCommand = CountryCommand
            End With
            CountryAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            CountryAdapter.Fill(CountryTable)
            tLD_OPEN = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblLand_OPEN: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the country name for the code in strPcLDKURZ and puts it into tLDLAND. A code that
    ''' is not found leaves tLDLAND empty.
    ''' </summary>
    Function tLD_FIND() As Boolean

        Try
            ' This is a single-column key search. It throws if tLD_OPEN has not given CountryTable
            ' its primary key.
            CountryRow = CountryTable.Rows.Find(New Object() {strPcLDKURZ})
            If Not CountryRow Is Nothing Then
                tLDLAND = CountryRow("LDLAND")
            Else
                tLDLAND = ""
            End If
            tLD_FIND = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblLand_FIND: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Disposes the country command and adapter, then empties and disposes CountryTable. It belongs
    ''' after the last tLD_FIND.
    ''' </summary>
    Function tLD_CLOSE() As Boolean

        Try
            CountryCommand.Dispose()
            CountryAdapter.Dispose()
            CountryTable.Clear()
            CountryTable.Dispose()
            tLD_CLOSE = True


        Catch ex As Exception

            strPcERRMES = "QTMEXC10/Error tblLand_CLOSE: " & ex.Message & vbLf & "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

End Class
