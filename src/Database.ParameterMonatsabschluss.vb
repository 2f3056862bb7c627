Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Math

Partial Public Class Database

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'GELBE Tabellen
    Public Function tPA_OPEN() As Boolean
        Try
            ' With CommandType.TableDirect, CommandText is a bare table name, not an SQL
            ' statement, so the adapter reads every column of tblParameter.
            With _parameterCommand
                .Connection = LocalConnection
                .CommandText = "tblParameter"
                .CommandType = CommandType.TableDirect
            End With
            With _parameterAdapter
                .SelectCommand = _parameterCommand
            End With
            ' AddWithKey makes Fill copy the provider's primary key into _parameterTable. Without
            ' it, Rows.Find below throws MissingPrimaryKeyException and the method returns False
            ' through the Catch.
            _parameterAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' The table is not cleared first. Because a key is present, a second call refreshes
            ' the rows already held by key instead of appending copies.
            _parameterAdapter.Fill(_parameterTable)

            ' Find compares 1 with the first primary key column. Only the row whose key equals 1
            ' is used, and any other rows in the table are ignored.
            _parameterRow = _parameterTable.Rows.Find(1)
            ' Each text column that is DBNull becomes an empty string, so callers never receive
            ' DBNull.Value in these string fields.
            If Not _parameterRow Is Nothing Then
                If _parameterRow.Item("PALIZENZ") Is System.DBNull.Value Then
                    tPALIZENZ = ""
                Else
                    tPALIZENZ = CStr(_parameterRow.Item("PALIZENZ"))
                End If
                If _parameterRow.Item("PASUNR") Is System.DBNull.Value Then
                    tPASUNR = ""
                Else
                    tPASUNR = CStr(_parameterRow.Item("PASUNR"))
                End If
                If _parameterRow.Item("PAKENNWORT") Is System.DBNull.Value Then
                    tPAKENNWORT = ""
                Else
                    tPAKENNWORT = CStr(_parameterRow.Item("PAKENNWORT"))
                End If
                If _parameterRow.Item("PAFTPADR") Is System.DBNull.Value Then
                    tPAFTPADR = ""
                Else
                    tPAFTPADR = CStr(_parameterRow.Item("PAFTPADR"))
                End If
                If _parameterRow.Item("PAFTPUSR") Is System.DBNull.Value Then
                    tPAFTPUSR = ""
                Else
                    tPAFTPUSR = CStr(_parameterRow.Item("PAFTPUSR"))
                End If
                If _parameterRow.Item("PAFTPPWD") Is System.DBNull.Value Then
                    tPAFTPPWD = ""
                Else
                    tPAFTPPWD = CStr(_parameterRow.Item("PAFTPPWD"))
                End If
                If _parameterRow.Item("PAFTPSTO") Is System.DBNull.Value Then
                    tPAFTPSTO = ""
                Else
                    tPAFTPSTO = CStr(_parameterRow.Item("PAFTPSTO"))
                End If
                If _parameterRow.Item("PANWO") Is System.DBNull.Value Then
                    tPANWO = ""
                Else
                    tPANWO = CStr(_parameterRow.Item("PANWO"))
                End If
                ' PADAINT, PAMANDANT and PASTANDORT fall back to 1 rather than 0 when the column
                ' is null. A caller therefore always sees a positive default for these numbers.
                If _parameterRow.Item("PADAINT") Is System.DBNull.Value Then
                    tPADAINT = 1
                Else
                    tPADAINT = CInt(_parameterRow.Item("PADAINT"))
                End If
                If _parameterRow.Item("PASPRACHE") Is System.DBNull.Value Then
                    tPASPRACHE = ""
                Else
                    tPASPRACHE = CStr(_parameterRow.Item("PASPRACHE"))
                End If
                If _parameterRow.Item("PASMTPNAM") Is System.DBNull.Value Then
                    ParameterSmtpServer = ""
                Else
                    ParameterSmtpServer = CStr(_parameterRow.Item("PASMTPNAM"))
                End If
                If _parameterRow.Item("PASMTPUSR") Is System.DBNull.Value Then
                    ParameterSmtpUser = ""
                Else
                    ParameterSmtpUser = CStr(_parameterRow.Item("PASMTPUSR"))
                End If
                If _parameterRow.Item("PASMTPPWD") Is System.DBNull.Value Then
                    ParameterSmtpPassword = ""
                Else
                    ParameterSmtpPassword = CStr(_parameterRow.Item("PASMTPPWD"))
                End If
                ' PASMTPSSL is the only column read without a DBNull test. A null there makes
                ' CBool throw, the remaining fields after it are not loaded, and the method
                ' reports failure.
                ParameterSmtpSsl = CBool(_parameterRow.Item("PASMTPSSL"))
                ' CLng widens the stored value to Long. A fractional value is rounded half to
                ' even, so 2.5 becomes 2.
                If _parameterRow.Item("PAMANDANT") Is System.DBNull.Value Then
                    tPAMANDANT = 1
                Else
                    tPAMANDANT = CLng(_parameterRow.Item("PAMANDANT"))
                End If
                If _parameterRow.Item("PASTANDORT") Is System.DBNull.Value Then
                    tPASTANDORT = 1
                Else
                    tPASTANDORT = CLng(_parameterRow.Item("PASTANDORT"))
                End If
                If _parameterRow.Item("PAPERSNR") Is System.DBNull.Value Then
                    tPAPERSNR = ""
                Else
                    tPAPERSNR = CStr(_parameterRow.Item("PAPERSNR"))
                End If
            End If

            ' Exit Function leaves before End Try, so only the Catch path can set the result to
            ' False.
            tPA_OPEN = True
            Exit Function
        Catch ex As Exception
            tPA_OPEN = False
            ' The text joins the exception message, the last 50 characters of the stack trace and
            ' the exception source, separated by line feeds. Strings.Right returns the whole trace
            ' when it is shorter than 50 characters.
            strPcERRMES = "QTMEXC10/Fehler beim Öffnen tblParameter: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "Bitte Fehler notieren!")
        End Try
    End Function
    Public Function tPA_CLOSE() As Boolean
        ' Disposes the command and adapter and empties the cached settings table. _parameterRow
        ' still refers to a row of the cleared table, so tPA_UPDATE is only meaningful after a
        ' fresh tPA_OPEN.
        Try
            _parameterCommand.Dispose()
            _parameterAdapter.Dispose()
            ' Clear removes every cached row before the table is disposed, so any code that still
            ' holds _parameterTable sees it empty.
            _parameterTable.Clear()
            _parameterTable.Dispose()
            tPA_CLOSE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter_CLOSE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPA_CLOSE = False
        End Try
    End Function
    Public Function tPA_UPDATE() As Boolean
        ' Copies the shared fields back into _parameterRow and saves the change to tblParameter.
        ' It needs a row found by tPA_OPEN. If _parameterRow is Nothing, the first assignment
        ' throws and the result is False.
        Try
            ' PALIZENZ is read by tPA_OPEN but never written here, so changes to tPALIZENZ stay in
            ' memory only.
            _parameterRow.Item("PASUNR") = tPASUNR
            _parameterRow.Item("PAKENNWORT") = tPAKENNWORT
            _parameterRow.Item("PAFTPADR") = tPAFTPADR
            _parameterRow.Item("PAFTPUSR") = tPAFTPUSR
            _parameterRow.Item("PAFTPPWD") = tPAFTPPWD
            _parameterRow.Item("PAFTPSTO") = tPAFTPSTO
            _parameterRow.Item("PANWO") = tPANWO
            _parameterRow.Item("PADAINT") = tPADAINT
            _parameterRow.Item("PASPRACHE") = tPASPRACHE
            _parameterRow.Item("PASMTPNAM") = ParameterSmtpServer
            _parameterRow.Item("PASMTPUSR") = ParameterSmtpUser
            _parameterRow.Item("PASMTPPWD") = ParameterSmtpPassword
            _parameterRow.Item("PASMTPSSL") = ParameterSmtpSsl
            _parameterRow.Item("PAMANDANT") = tPAMANDANT
            _parameterRow.Item("PASTANDORT") = tPASTANDORT
            _parameterRow.Item("PAPERSNR") = tPAPERSNR

            ' Creating the builder over the adapter is enough: it supplies INSERT, UPDATE and
            ' DELETE commands when Update runs. These commands are generated from the key columns
            ' Fill recorded.
            SharedCommandBuilder = New OleDbCommandBuilder(_parameterAdapter)
            ' Only rows whose RowState changed are sent. If every assigned value equals the stored
            ' one, the row may still count as Modified, because assigning Item marks it that way.
            _parameterAdapter.Update(_parameterTable)
            tPA_UPDATE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter_UPDATE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPA_UPDATE = False
        End Try
    End Function
    Public Function tMA_OPEN() As Boolean
        ' Loads all of tblMandant over FileConnection into ClientTable with its key, so tMA_FIND
        ' can look up a client by number.
        Try
            With ClientCommand
                .Connection = FileConnection
                .CommandText = "tblMandant"
                .CommandType = CommandType.TableDirect
            End With
            With ClientAdapter
                .SelectCommand = ClientCommand
            End With
            ClientAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' As in tPA_OPEN, no Clear precedes Fill, so repeated opens merge rows by key.
            ClientAdapter.Fill(ClientTable)
            tMA_OPEN = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMandant_OPEN: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMA_OPEN = False
        End Try
    End Function
    Public Function tMA_FIND() As Boolean
        ' Looks up the client whose key equals tMANR. A missing client is not an error:
        ' ClientRow becomes Nothing and the result is still True, so callers must test
        ' ClientRow themselves.
        Try
            ' Find throws MissingPrimaryKeyException if tMA_OPEN has not filled ClientTable with
            ' a key first.
            ClientRow = ClientTable.Rows.Find(tMANR)
            tMA_FIND = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMandant_FIND: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMA_FIND = False
        End Try
    End Function
    Public Function tMA_UPDATE() As Boolean
        ' Saves pending client changes in a fixed order: inserts first, then modifications, then
        ' deletions. Each group is passed to the adapter as its own row array.
        Dim rows() As DataRow
        Try
            ' The builder's commands are assigned to the adapter explicitly. Each Update call
            ' below therefore uses the same generated INSERT, UPDATE and DELETE statements.
            SharedCommandBuilder = New OleDbCommandBuilder(ClientAdapter)
            ClientAdapter.UpdateCommand = SharedCommandBuilder.GetUpdateCommand
            ClientAdapter.InsertCommand = SharedCommandBuilder.GetInsertCommand
            ClientAdapter.DeleteCommand = SharedCommandBuilder.GetDeleteCommand
            ' Update accepts each row it saves, so an added row becomes Unchanged. It is not
            ' picked up again by the ModifiedCurrent selection that follows.
            rows = ClientTable.Select("", "", DataViewRowState.Added)
            If rows.Length > 0 Then
                ClientAdapter.Update(rows)
            End If
            ' ModifiedCurrent returns rows edited since the last AcceptChanges, in their current
            ' version.
            rows = ClientTable.Select("", "", DataViewRowState.ModifiedCurrent)
            If rows.Length > 0 Then
                ClientAdapter.Update(rows)
            End If
            ' Deleted rows are only visible through this state filter. After Update they are
            ' detached from ClientTable.
            rows = ClientTable.Select("", "", DataViewRowState.Deleted)
            If rows.Length > 0 Then
                ClientAdapter.Update(rows)
            End If
            tMA_UPDATE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMandant_UPDATE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMA_UPDATE = False
        End Try
    End Function
    Public Function tMA_CLOSE() As Boolean
        Try
            ClientCommand.Dispose()
            ClientAdapter.Dispose()
            ClientTable.Clear()
            ClientTable.Dispose()
            tMA_CLOSE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMandant_CLOSE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMA_CLOSE = False
        End Try
    End Function
    Public Function tMO_OPEN() As Boolean
        ' Reloads tblMonatsabschluss over FileConnection from scratch. The Clear keeps rows
        ' deleted in the database from staying in the cache.
        Try
            ' Unlike tPA_OPEN and tMA_OPEN, this open discards the previous contents. Any unsaved
            ' changes in MonthlySummaryTable are lost.
            MonthlySummaryTable.Clear()
            With MonthlySummaryCommand
                .Connection = FileConnection
                .CommandText = "tblMonatsabschluss"
                .CommandType = CommandType.TableDirect
            End With
            With MonthlySummaryAdapter
                .SelectCommand = MonthlySummaryCommand
            End With
            MonthlySummaryAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' AddWithKey supplies the five-column key that tMO_FIND relies on.
            MonthlySummaryAdapter.Fill(MonthlySummaryTable)
            tMO_OPEN = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMonatsabschluss_OPEN: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMO_OPEN = False
        End Try
    End Function
    Public Function tMO_FIND() As Boolean
        ' Loads one employee's monthly closing into the shared tMO* and MonthlySummary* fields.
        ' The row is chosen by client, site, person number, year and month. A missing record gives
        ' zeros, an empty remark and sequence 0, and still returns True.
        Try
            ' The array values are matched to the primary key columns in key order. They must be
            ' listed in the same order as the key Fill installed, or Find compares values against
            ' the wrong columns.
            MonthlySummaryRow = MonthlySummaryTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, MonthlySummaryPersonNumber, tMOJAHR, tMOMONAT})
            If Not MonthlySummaryRow Is Nothing Then
                ' MOLFDNR and the numeric columns below have no DBNull test. A null in any of them
                ' throws and makes the method return False, with the fields only partly filled.
                MonthlySummarySequence = CLng(MonthlySummaryRow.Item("MOLFDNR"))
                If MonthlySummaryRow.Item("MOBEMERK") Is System.DBNull.Value Then
                    tMOBEMERK = ""
                Else
                    tMOBEMERK = CStr(MonthlySummaryRow.Item("MOBEMERK"))
                End If
                ' CInt rounds a fractional value half to even: 6.5 becomes 6 and 7.5 becomes 8.
                ' The day columns below are read with CDbl and keep their fractions, for example
                ' 0.5.
                tMOGESAZ = CInt(MonthlySummaryRow.Item("MOGESAZ"))
                tMOSTDAZ = CInt(MonthlySummaryRow.Item("MOSTDAZ"))
                MonthlySummaryAccountBalance = CInt(MonthlySummaryRow.Item("MOKTOAZ"))
                tMOURLTG = CDbl(MonthlySummaryRow.Item("MOURLTG"))
                tMOSOUTG = CDbl(MonthlySummaryRow.Item("MOSOUTG"))
                tMOKRATG = CDbl(MonthlySummaryRow.Item("MOKRATG"))
                tMOFORTG = CDbl(MonthlySummaryRow.Item("MOFORTG"))
                MonthlySummaryChildSickDays = CDbl(MonthlySummaryRow.Item("MOKIKTG"))
            Else
                'nicht gefunden: Record ist nicht vorhanden
                MonthlySummarySequence = 0
                ' Resetting every field here keeps values from the previously found employee out
                ' of the next export. MonthlySummarySequence = 0 is what marks the record as
                ' absent.
                tMOBEMERK = ""
                tMOGESAZ = 0
                tMOSTDAZ = 0
                MonthlySummaryAccountBalance = 0
                tMOURLTG = 0
                tMOSOUTG = 0
                tMOKRATG = 0
                tMOFORTG = 0
                MonthlySummaryChildSickDays = 0
            End If

            ' True only means the lookup ran. Whether a record exists is shown by
            ' MonthlySummaryRow and MonthlySummarySequence.
            tMO_FIND = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMonatsabschluss_FIND: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMO_FIND = False
        End Try
    End Function
    Public Function tMO_CLOSE() As Boolean
        ' Disposes the monthly closing command and adapter and empties their table.
        ' MonthlySummaryRow may still point at a row of the cleared table.
        Try
            MonthlySummaryCommand.Dispose()
            MonthlySummaryAdapter.Dispose()
            MonthlySummaryTable.Clear()
            MonthlySummaryTable.Dispose()
            tMO_CLOSE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMonatsabschluss_CLOSE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMO_CLOSE = False
        End Try
    End Function
    Public Function tMO_UPDATE() As Boolean
        ' Saves every pending insert, change and deletion in MonthlySummaryTable in one call,
        ' using commands generated by the builder. The adapter decides the order, unlike the
        ' separate passes in tMA_UPDATE.
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(MonthlySummaryAdapter)
            ' Rows that Update accepts become Unchanged, so a second call without new edits sends
            ' nothing.
            MonthlySummaryAdapter.Update(MonthlySummaryTable)
            tMO_UPDATE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMonatsabschluss_UPDATE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMO_UPDATE = False
        End Try
    End Function
    Public Function tMT_OPEN() As Boolean
        ' Loads ttmpMonatsabschluss through conTMP rather than FileConnection. The Clear first
        ' makes each open start from the table's current contents.
        Try
            MonthlyTotalTable.Clear()
            With MonthlyTotalCommand
                ' This table lives on conTMP, so tMT_UPDATE writes through that connection too.
                .Connection = conTMP
                .CommandText = "ttmpMonatsabschluss"
                .CommandType = CommandType.TableDirect
            End With
            With MonthlyTotalAdapter
                .SelectCommand = MonthlyTotalCommand
            End With
            MonthlyTotalAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            MonthlyTotalAdapter.Fill(MonthlyTotalTable)
            tMT_OPEN = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error ttmpMonatsabschluss_OPEN: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMT_OPEN = False
        End Try
    End Function
    Public Function tMT_FIND() As Boolean
        Try
            ' Same five-part key scheme as tMO_FIND, but with MonthlyTotalYear and tMTMONAT. Both
            ' must be set, together with strPcMANR and strPcSTORT, before this call.
            MonthlyTotalRow = MonthlyTotalTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, MonthlyTotalPersonNumber, MonthlyTotalYear, tMTMONAT})
            If Not MonthlyTotalRow Is Nothing Then
                MonthlyTotalSequence = CLng(MonthlyTotalRow.Item("MTLFDNR"))
                If MonthlyTotalRow.Item("MTBEMERK") Is System.DBNull.Value Then
                    tMTBEMERK = ""
                Else
                    tMTBEMERK = CStr(MonthlyTotalRow.Item("MTBEMERK"))
                End If
                If MonthlyTotalRow.Item("MTNAME") Is System.DBNull.Value Then
                    tMTNAME = ""
                Else
                    tMTNAME = CStr(MonthlyTotalRow.Item("MTNAME"))
                End If
                If MonthlyTotalRow.Item("MTABTL") Is System.DBNull.Value Then
                    MonthlyTotalDepartment = ""
                Else
                    MonthlyTotalDepartment = CStr(MonthlyTotalRow.Item("MTABTL"))
                End If
                If MonthlyTotalRow.Item("MTABTLTX") Is System.DBNull.Value Then
                    MonthlyTotalDepartmentText = ""
                Else
                    MonthlyTotalDepartmentText = CStr(MonthlyTotalRow.Item("MTABTLTX"))
                End If
                If MonthlyTotalRow.Item("MTKST") Is System.DBNull.Value Then
                    MonthlyTotalCostCenter = ""
                Else
                    MonthlyTotalCostCenter = CStr(MonthlyTotalRow.Item("MTKST"))
                End If
                If MonthlyTotalRow.Item("MTKSTTX") Is System.DBNull.Value Then
                    MonthlyTotalCostCenterText = ""
                Else
                    MonthlyTotalCostCenterText = CStr(MonthlyTotalRow.Item("MTKSTTX"))
                End If
                ' The numeric columns are read without DBNull tests. A null makes the method
                ' return False after the text fields have already been filled.
                MonthlyTotalActualTime = CInt(MonthlyTotalRow.Item("MTGESAZ"))
                MonthlyTotalTargetTime = CInt(MonthlyTotalRow.Item("MTSTDAZ"))
                MonthlyTotalAccountBalance = CInt(MonthlyTotalRow.Item("MTKTOAZ"))
                MonthlyTotalLeaveDays = CDbl(MonthlyTotalRow.Item("MTURLTG"))
                tMTSOUTG = CDbl(MonthlyTotalRow.Item("MTSOUTG"))
                MonthlyTotalSickDays = CDbl(MonthlyTotalRow.Item("MTKRATG"))
                MonthlyTotalTrainingDays = CDbl(MonthlyTotalRow.Item("MTFORTG"))
                MonthlyTotalChildSickDays = CDbl(MonthlyTotalRow.Item("MTKIKTG"))
            Else
                'nicht gefunden: Record ist nicht vorhanden
                tMTNAME = ""
                ' Every text and numeric field is reset, so a missing employee month yields blanks
                ' and zeros instead of the last match. Unlike tMO_FIND, MonthlyTotalSequence is
                ' left unchanged here.
                MonthlyTotalDepartment = ""
                MonthlyTotalDepartmentText = ""
                MonthlyTotalCostCenter = ""
                MonthlyTotalCostCenterText = ""
                tMTBEMERK = ""
                MonthlyTotalActualTime = 0
                MonthlyTotalTargetTime = 0
                MonthlyTotalAccountBalance = 0
                MonthlyTotalLeaveDays = 0
                tMTSOUTG = 0
                MonthlyTotalSickDays = 0
                MonthlyTotalTrainingDays = 0
                MonthlyTotalChildSickDays = 0
            End If

            ' Callers test MonthlyTotalRow for Nothing to tell a found record from the zeroed
            ' defaults.
            tMT_FIND = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblMonatsabschluss_FIND: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 51) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMT_FIND = False
        End Try
    End Function
    Public Function tMT_CLOSE() As Boolean
        ' Disposes the monthly summary command and adapter and empties MonthlyTotalTable.
        Try
            MonthlyTotalCommand.Dispose()
            MonthlyTotalAdapter.Dispose()
            MonthlyTotalTable.Clear()
            MonthlyTotalTable.Dispose()
            tMT_CLOSE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error ttmpMonatsabschluss_CLOSE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMT_CLOSE = False
        End Try
    End Function
    Public Function tMT_UPDATE() As Boolean
        ' Same three-pass save as tMA_UPDATE: added rows, then modified rows, then deleted rows,
        ' each sent as its own array through the builder's explicit commands.
        Dim rows() As DataRow
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(MonthlyTotalAdapter)
            MonthlyTotalAdapter.UpdateCommand = SharedCommandBuilder.GetUpdateCommand
            MonthlyTotalAdapter.InsertCommand = SharedCommandBuilder.GetInsertCommand
            MonthlyTotalAdapter.DeleteCommand = SharedCommandBuilder.GetDeleteCommand
            ' Because each Update accepts its rows, a row inserted in this pass is not sent again
            ' as modified in the next one.
            rows = MonthlyTotalTable.Select("", "", DataViewRowState.Added)
            If rows.Length > 0 Then
                MonthlyTotalAdapter.Update(rows)
            End If
            rows = MonthlyTotalTable.Select("", "", DataViewRowState.ModifiedCurrent)
            If rows.Length > 0 Then
                MonthlyTotalAdapter.Update(rows)
            End If
            rows = MonthlyTotalTable.Select("", "", DataViewRowState.Deleted)
            If rows.Length > 0 Then
                MonthlyTotalAdapter.Update(rows)
            End If
            tMT_UPDATE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error ttmpMonatsabschluss_UPDATE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tMT_UPDATE = False
        End Try
    End Function
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'ROSA Tabellen
    Public Function t42_OPEN() As Boolean
        ' Opens the protocol table named by strPcSQLPROT over FileConnection into ProtocolTable.
        Try
            With ProtocolCommand
                .Connection = FileConnection
                ' Under TableDirect, strPcSQLPROT must hold a table name, not a SELECT statement.
                .CommandText = strPcSQLPROT
                .CommandType = CommandType.TableDirect
            End With
            With ProtocolAdapter
                .SelectCommand = ProtocolCommand
            End With
            ProtocolAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' Without a Clear, rows already in ProtocolTable are refreshed by key and new rows are
            ' appended.
            ProtocolAdapter.Fill(ProtocolTable)

            t42_OPEN = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblProtokoll_OPEN: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            t42_OPEN = False
        End Try
    End Function
    Public Function t42_UPDATE() As Boolean
        ' Sends all pending ProtocolTable changes to the protocol table using builder-generated
        ' commands. Generating UPDATE and DELETE needs the key that Fill recorded in t42_OPEN.
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(ProtocolAdapter)
            ProtocolAdapter.Update(ProtocolTable)
            t42_UPDATE = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblProtokoll_UPDATE: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            t42_UPDATE = False
        End Try
    End Function
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'violette Tabellen
    Public Function tAC_OPEN() As Boolean
        Try
            ' Empties AccessControl data and drops any earlier key before refilling, so each open
            ' starts from the current database rows.
            AccessControlTable.Clear()
            ' Clearing the key before Fill lets the schema from the database be applied without an
            ' existing key interfering. The key set afterwards then decides how lookups work.
            AccessControlTable.PrimaryKey = Nothing
            With AccessControlCommand
                .Connection = FileConnection
                .CommandText = "tblAccessControl"
                .CommandType = CommandType.TableDirect
            End With
            With AccessControlAdapter
                .SelectCommand = AccessControlCommand
            End With
            AccessControlAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            AccessControlAdapter.Fill(AccessControlTable)
            ' After this, AccessControlTable.Rows.Find takes three values in the order ACTYP, ACNAME,
            ' ACOBJEKT, whatever key the provider reported. Adding a row that repeats all three
            ' throws a ConstraintException.
            AccessControlTable.PrimaryKey = New DataColumn() { _
            AccessControlTable.Columns("ACTYP"), _
            AccessControlTable.Columns("ACNAME"), _
            AccessControlTable.Columns("ACOBJEKT")}

            tAC_OPEN = True
            Exit Function
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAccessControl_OPEN: " & ex.Message & vbLf & _
            "Reason: " & Microsoft.VisualBasic.Right(ex.StackTrace, 50) & vbLf & _
            "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tAC_OPEN = False
        End Try
    End Function

End Class
