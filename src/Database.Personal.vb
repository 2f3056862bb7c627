Imports System.Windows.Forms
Imports System.Data.OleDb

Partial Public Class Database

#Region "tblParameter - Spezielle Methoden (QTMFIL10)"
    ''' <summary>
    ''' Reads and saves the settings row, the staff rows and the staff-calendar rows of an OLE DB
    ''' database through one in-memory DataTable per database table. The OPEN methods fill a table
    ''' from the database, and the FIND methods look up one row by its primary key. The key values
    ''' come from shared fields (strPcMANR, strPcSTORT, PersonNumber, lngPcDATUM), and FIND copies
    ''' the row's columns into class fields, putting defaults in place of DBNull. The UPDATE methods
    ''' write the table's changes back, and the CLOSE methods dispose the command, adapter and
    ''' table, so calls must run OPEN, then FIND or UPDATE, then CLOSE. Every method returns True on
    ''' success; on an exception it stores the text in strPcERRMES, shows it in a message box and
    ''' returns False.
    ''' </summary>
    Public Function tPF_FIND() As Boolean
        'Return.Error.Exit in [tblParameter_OPEN]
        Try
            ' Rows.Find only works once the table has a PrimaryKey. The values must follow the
            ' key's column order, here company then location. With no key set, Find throws, and
            ' the Catch below turns that into a False result.
            ProfileRow = ProfileTable.Rows.Find(New Object() {strPcMANR, strPcSTORT})
            ' When no row matches, the Else branch resets most profile fields, so values from an
            ' earlier lookup are not mistaken for this one.
            If Not (ProfileRow Is Nothing) Then
                ProfilePersonNumber = ProfileRow("PFPENR")

                ' Each nullable column is checked against DBNull first, because DBNull cannot be
                ' converted to a string or number field. A null column therefore gets a fixed
                ' default: 0 here, "" for text.
                If (ProfileRow("PFSTDKAL") Is System.DBNull.Value) Then
                    ProfileStandardCalendar = 0
                Else
                    ProfileStandardCalendar = ProfileRow("PFSTDKAL")
                End If

                ' A missing interval becomes 1 rather than 0.
                If (ProfileRow("PFINTVAL") Is System.DBNull.Value) Then
                    tPFINTVAL = 1
                Else
                    tPFINTVAL = ProfileRow("PFINTVAL")
                End If

                If (ProfileRow("PFLIZENZ") Is System.DBNull.Value) Then
                    tPFLIZENZ = ""
                Else
                    tPFLIZENZ = ProfileRow("PFLIZENZ")
                End If

                If (ProfileRow("PFSMTP") Is System.DBNull.Value) Then
                    ProfileSmtpServer = ""
                Else
                    ProfileSmtpServer = ProfileRow("PFSMTP")
                End If

                If (ProfileRow("PFEMUSR") Is System.DBNull.Value) Then
                    ProfileMailUser = ""
                Else
                    ProfileMailUser = ProfileRow("PFEMUSR")
                End If

                If (ProfileRow("PFEMPWD") Is System.DBNull.Value) Then
                    ProfileMailPassword = ""
                Else
                    ProfileMailPassword = ProfileRow("PFEMPWD")
                End If

                If (ProfileRow("PFEMPORT") Is System.DBNull.Value) Then
                    tPFEMPORT = ""
                Else
                    tPFEMPORT = ProfileRow("PFEMPORT")
                End If

                If (ProfileRow("PFEMEIG") Is System.DBNull.Value) Then
                    tPFEMEIG = ""
                Else
                    tPFEMEIG = ProfileRow("PFEMEIG")
                End If

                ' Unlike the columns around them, these five are read without a DBNull check, so
                ' they rely on the column holding a value.
                tPFEMAUTH = ProfileRow("PFEMAUTH")
                ProfileMailSsl = ProfileRow("PFEMSSL")
                tPFFREISA = ProfileRow("PFFREISA")
                tPFFREISO = ProfileRow("PFFREISO")
                tPFFREIFT = ProfileRow("PFFREIFT")

                If (ProfileRow("PFFTPADR") Is System.DBNull.Value) Then
                    tPFFTPADR = ""
                Else
                    tPFFTPADR = ProfileRow("PFFTPADR")
                End If

                If (ProfileRow("PFFTPUSR") Is System.DBNull.Value) Then
                    ProfileFtpUser = ""
                Else
                    ProfileFtpUser = ProfileRow("PFFTPUSR")
                End If

                If (ProfileRow("PFFTPPWD") Is System.DBNull.Value) Then
                    ProfileFtpPassword = ""
                Else
                    ProfileFtpPassword = ProfileRow("PFFTPPWD")
                End If

                If (ProfileRow("PFFTPSTO") Is System.DBNull.Value) Then
                    tPFFTPSTO = ""
                Else
                    tPFFTPSTO = ProfileRow("PFFTPSTO")
                End If

                If (ProfileRow("PFEXPATH") Is System.DBNull.Value) Then
                    tPFEXPATH = ""
                Else
                    tPFEXPATH = ProfileRow("PFEXPATH")
                End If

                ' A missing business number becomes 1, not 0.
                If (ProfileRow("PFBUNR") Is System.DBNull.Value) Then
                    ProfileBookingNumber = 1
                Else
                    ProfileBookingNumber = ProfileRow("PFBUNR")
                End If


                ' Both transfer settings default to 0 when null.
                If (ProfileRow("PFPNTRANS") Is System.DBNull.Value) Then
                    tPFPNTRANS = 0
                Else
                    tPFPNTRANS = ProfileRow("PFPNTRANS")
                End If

                If (ProfileRow("PFAUTRANS") Is System.DBNull.Value) Then
                    tPFAUTRANS = 0
                Else
                    tPFAUTRANS = ProfileRow("PFAUTRANS")
                End If

            Else
                ' This branch does not touch tPFINTVAL, tPFLIZENZ, tPFEMEIG, the three tPFFREI
                ' fields, ProfileBookingNumber, tPFPNTRANS or tPFAUTRANS. When no row is found,
                ' those keep whatever an earlier call left in them.
                ProfilePersonNumber = 0
                ProfileStandardCalendar = 0
                ProfileSmtpServer = ""
                ProfileMailUser = ""
                ProfileMailPassword = ""
                tPFEMPORT = ""
                tPFEMAUTH = False
                ProfileMailSsl = False
                tPFFTPADR = ""
                ProfileFtpUser = ""
                ProfileFtpPassword = ""
                tPFFTPSTO = ""
                tPFEXPATH = ""
            End If

            ' True is returned whether or not a row was found. Callers tell a miss apart by the
            ' reset fields, for example ProfilePersonNumber = 0.
            tPF_FIND = True
        Catch ex As Exception
            ' Right keeps only the last 50 characters of the stack trace, or all of it when the
            ' trace is shorter. The message stays in strPcERRMES, so a caller can read it again
            ' after getting False.
            strPcERRMES = "QTMEXC10/Error tblParameter(QTMFIL10)_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPF_FIND = False
        End Try
    End Function


    Public Function tPF_UPDATE() As Boolean
        'Return.Error.Exit in [tblParameter_OPEN]
        Try
            ' The command builder attaches to the adapter and generates INSERT, UPDATE and DELETE
            ' commands from its SelectCommand. That needs key columns in the select result.
            ' Keeping the builder in SharedCommandBuilder keeps it referenced while Update runs.
            SharedCommandBuilder = New OleDbCommandBuilder(ProfileAdapter)
            ' Update sends only rows whose RowState is Added, Modified or Deleted, then accepts
            ' those changes. Edits must be made on the DataTable rows, not on the copied fields.
            ProfileAdapter.Update(ProfileTable)

            tPF_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter(QTMFIL10)_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPF_UPDATE = False
        End Try
    End Function


    Public Function tPF_CLOSE() As Boolean
        'Return.Error.Exit in [tblParameter_OPEN]
        Try
            ' Disposes the profile objects. Later FIND or UPDATE calls need the table filled again
            ' first.
            ProfileCommand.Dispose()
            ProfileAdapter.Dispose()
            ProfileTable.Clear()
            ProfileTable.Dispose()

            tPF_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter(QTMFIL10)_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPF_CLOSE = False
        End Try
    End Function

#End Region 'tblParameter

#Region "tblPersonal - Allgemeine Methoden"
    Public Function tPN_OPEN() As Boolean
        'Return.Error.Exit in [tblPersonal_OPEN]
        Try
            ' Clearing first drops rows and unsaved edits from an earlier fill, so the table holds
            ' exactly what this fill reads.
            PersonTable.Clear()
            With PersonCommand
                .Connection = FileConnection
                .CommandText = "tblPersonal"
                ' With TableDirect the CommandText is a table name, and the provider returns every
                ' row and column of that table without a SELECT statement.
                .CommandType = CommandType.TableDirect
            End With

            With PersonAdapter
                .SelectCommand = PersonCommand
            End With

            ' AddWithKey makes Fill copy column and key information from the database schema into
            ' the table, which Rows.Find and the command builder rely on.
            PersonAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey  'PrimaryKey bestimmen
            PersonAdapter.Fill(PersonTable)  'Holt auch PrimaryKey

            ' The key is set explicitly to company, location and staff number in this order,
            ' replacing whatever key Fill found. tPN_FIND passes its values in the same order.
            PersonTable.PrimaryKey = New DataColumn() {PersonTable.Columns("PNMANR"), PersonTable.Columns("PNSTORT"), PersonTable.Columns("PNNR")} 'PrimaryKey setzen
            tPN_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_OPEN = False
        End Try
    End Function

    Public Function tPN_OPEN_SQL() As Boolean
        'Return.Error.Exit in [CLSSQL]
        Try
            ' Builds the detail command from the query text in strPcSQL and the current company
            ' and location values. The detail table is cleared so it holds only this query's
            ' result.
            PersonDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)
            PersonDetailTable.Clear()

            'SQL ausführen
            PersonDetailAdapter.SelectCommand = PersonDetailCommand
            ' This Fill does not set AddWithKey, so PersonDetailTable gets columns but no primary
            ' key and cannot be searched with Rows.Find.
            PersonDetailAdapter.Fill(PersonDetailTable)

            tPN_OPEN_SQL = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_OPEN_SQL = False
        End Try
    End Function

    Public Function tPN_FIND() As Boolean
        'Return.Error.Exit in [tblPersonal_OPEN]
        Try
            ' PersonNumber is both input and output. It supplies the third key part here, and a
            ' hit writes the stored number back to it.
            PersonRow = PersonTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, PersonNumber})

            If Not (PersonRow Is Nothing) Then
                tPNID = PersonRow("PNID")
                tPNMANR = PersonRow("PNMANR")
                tPNSTORT = PersonRow("PNSTORT")
                PersonNumber = PersonRow("PNNR")
                PersonActive = PersonRow("PNAKTIV")

                ' From here on each nullable column gets a DBNull check. Text defaults to "",
                ' numbers to 0, and dates and times to Nothing.
                If (PersonRow("PNANREDE") Is System.DBNull.Value) Then
                    tPNANREDE = ""
                Else
                    tPNANREDE = PersonRow("PNANREDE")
                End If

                If (PersonRow("PNTITEL") Is System.DBNull.Value) Then
                    tPNTITEL = ""
                Else
                    tPNTITEL = PersonRow("PNTITEL")
                End If

                If (PersonRow("PNNACH") Is System.DBNull.Value) Then
                    tPNNACH = ""
                Else
                    tPNNACH = PersonRow("PNNACH")
                End If

                If (PersonRow("PNVOR") Is System.DBNull.Value) Then
                    tPNVOR = ""
                Else
                    tPNVOR = PersonRow("PNVOR")
                End If

                If (PersonRow("PNZUSATZ") Is System.DBNull.Value) Then
                    PersonAddition = ""
                Else
                    PersonAddition = PersonRow("PNZUSATZ")
                End If

                If (PersonRow("PNSTRASSE") Is System.DBNull.Value) Then
                    tPNSTRASSE = ""
                Else
                    tPNSTRASSE = PersonRow("PNSTRASSE")
                End If

                If (PersonRow("PNPLZ") Is System.DBNull.Value) Then
                    PersonPostalCode = ""
                Else
                    PersonPostalCode = PersonRow("PNPLZ")
                End If

                If (PersonRow("PNORT") Is System.DBNull.Value) Then
                    tPNORT = ""
                Else
                    tPNORT = PersonRow("PNORT")
                End If

                If (PersonRow("PNLAND") Is System.DBNull.Value) Then
                    tPNLAND = ""
                Else
                    tPNLAND = PersonRow("PNLAND")
                End If

                If (PersonRow("PNTELEFON") Is System.DBNull.Value) Then
                    tPNTELEFON = ""
                Else
                    tPNTELEFON = PersonRow("PNTELEFON")
                End If

                If (PersonRow("PNMOBIL") Is System.DBNull.Value) Then
                    tPNMOBIL = ""
                Else
                    tPNMOBIL = PersonRow("PNMOBIL")
                End If

                If (PersonRow("PNEMAIL") Is System.DBNull.Value) Then
                    tPNEMAIL = ""
                Else
                    tPNEMAIL = PersonRow("PNEMAIL")
                End If

                If (PersonRow("PNKST") Is System.DBNull.Value) Then
                    PersonCostCenter = ""
                Else
                    PersonCostCenter = PersonRow("PNKST")
                End If

                If (PersonRow("PNABTL") Is System.DBNull.Value) Then
                    PersonDepartment = ""
                Else
                    PersonDepartment = PersonRow("PNABTL")
                End If

                If (PersonRow("PNABTLTEL") Is System.DBNull.Value) Then
                    tPNABTLTEL = ""
                Else
                    tPNABTLTEL = PersonRow("PNABTLTEL")
                End If

                If (PersonRow("PNABTLPOS") Is System.DBNull.Value) Then
                    tPNABTLPOS = ""
                Else
                    tPNABTLPOS = PersonRow("PNABTLPOS")
                End If

                ' Birth date and the three in/out time pairs below use Nothing as their empty
                ' value. Callers must test for that instead of for "".
                If PersonRow("PNGEBURT") Is System.DBNull.Value Then
                    tPNGEBURT = Nothing
                Else
                    tPNGEBURT = PersonRow("PNGEBURT")
                End If

                If (PersonRow("PNGEBORT") Is System.DBNull.Value) Then
                    tPNGEBORT = ""
                Else
                    tPNGEBORT = PersonRow("PNGEBORT")
                End If

                If (PersonRow("PNGESCHLECHT") Is System.DBNull.Value) Then
                    tPNGESCHLECHT = ""
                Else
                    tPNGESCHLECHT = PersonRow("PNGESCHLECHT")
                End If

                If (PersonRow("PNNAT") Is System.DBNull.Value) Then
                    tPNNAT = ""
                Else
                    tPNNAT = PersonRow("PNNAT")
                End If

                If (PersonRow("PNBEMERKUNG") Is System.DBNull.Value) Then
                    tPNBEMERKUNG = ""
                Else
                    tPNBEMERKUNG = PersonRow("PNBEMERKUNG")
                End If

                ' Monthly hours and the vacation figures below default to 0 when the column is
                ' null.
                If (PersonRow("PNMMAZ") Is System.DBNull.Value) Then
                    PersonMonthlyHours = 0
                Else
                    PersonMonthlyHours = PersonRow("PNMMAZ")
                End If

                If (PersonRow("PNURLTAGE") Is System.DBNull.Value) Then
                    tPNURLTAGE = 0
                Else
                    tPNURLTAGE = PersonRow("PNURLTAGE")
                End If

                If (PersonRow("PNURLANF") Is System.DBNull.Value) Then
                    tPNURLANF = 0
                Else
                    tPNURLANF = PersonRow("PNURLANF")
                End If

                If (PersonRow("PNRESTURL") Is System.DBNull.Value) Then
                    tPNRESTURL = 0
                Else
                    tPNRESTURL = PersonRow("PNRESTURL")
                End If

                If (PersonRow("PNVERFURL") Is System.DBNull.Value) Then
                    tPNVERFURL = 0
                Else
                    tPNVERFURL = PersonRow("PNVERFURL")
                End If

                If (PersonRow("PNEIN1") Is System.DBNull.Value) Then
                    tPNEIN1 = Nothing
                Else
                    tPNEIN1 = PersonRow("PNEIN1")
                End If

                If (PersonRow("PNAUS1") Is System.DBNull.Value) Then
                    tPNAUS1 = Nothing
                Else
                    tPNAUS1 = PersonRow("PNAUS1")
                End If

                If (PersonRow("PNEIN2") Is System.DBNull.Value) Then
                    tPNEIN2 = Nothing
                Else
                    tPNEIN2 = PersonRow("PNEIN2")
                End If

                If (PersonRow("PNAUS2") Is System.DBNull.Value) Then
                    tPNAUS2 = Nothing
                Else
                    tPNAUS2 = PersonRow("PNAUS2")
                End If

                If (PersonRow("PNEIN3") Is System.DBNull.Value) Then
                    tPNEIN3 = Nothing
                Else
                    tPNEIN3 = PersonRow("PNEIN3")
                End If

                If (PersonRow("PNAUS3") Is System.DBNull.Value) Then
                    tPNAUS3 = Nothing
                Else
                    tPNAUS3 = PersonRow("PNAUS3")
                End If

                If (PersonRow("PNZMNR") Is System.DBNull.Value) Then
                    PersonTimeModelNumber = ""
                Else
                    PersonTimeModelNumber = PersonRow("PNZMNR")
                End If

                If (PersonRow("PNAENDDAT") Is System.DBNull.Value) Then
                    tPNAENDDAT = Nothing
                Else
                    tPNAENDDAT = PersonRow("PNAENDDAT")
                End If

                If (PersonRow("PNAENDUSR") Is System.DBNull.Value) Then
                    PersonChangedUser = ""
                Else
                    PersonChangedUser = PersonRow("PNAENDUSR")
                End If

                If (PersonRow("PNPICPATH") Is System.DBNull.Value) Then
                    tPNPICPATH = ""
                Else
                    tPNPICPATH = PersonRow("PNPICPATH")
                End If

                ' The colour default here must match the one in the not-found branch below, so
                ' both paths give the same empty colour.
                If (PersonRow("PNFARBE") Is System.DBNull.Value) Then
                    tPNFARBE = -16777216
                Else
                    tPNFARBE = PersonRow("PNFARBE")
                End If

                ' A null font value becomes -1. The not-found branch does not reset this field.
                If (PersonRow("PNFONT") Is System.DBNull.Value) Then
                    tPNFONT = -1
                Else
                    tPNFONT = PersonRow("PNFONT")
                End If

            Else
                ' PersonNumber is set to "" so callers can tell a miss. PersonActive becomes True,
                ' the default for a new entry. tPNID, tPNMANR, tPNSTORT, PersonMonthlyHours,
                ' tPNRESTURL, tPNVERFURL and tPNFONT are not reset here and keep their earlier
                ' values.
                PersonNumber = ""
                PersonActive = True
                tPNANREDE = ""
                tPNTITEL = ""
                tPNNACH = ""
                tPNVOR = ""
                PersonAddition = ""
                tPNSTRASSE = ""
                PersonPostalCode = ""
                tPNORT = ""
                tPNLAND = ""
                tPNTELEFON = ""
                tPNMOBIL = ""
                tPNEMAIL = ""
                PersonCostCenter = ""
                PersonDepartment = ""
                tPNABTLTEL = ""
                tPNABTLPOS = ""
                tPNGEBURT = Nothing
                tPNGEBORT = ""
                tPNGESCHLECHT = ""
                tPNNAT = ""
                tPNBEMERKUNG = ""
                tPNURLTAGE = 0
                tPNURLANF = 0
                tPNEIN1 = Nothing
                tPNAUS1 = Nothing
                tPNEIN2 = Nothing
                tPNAUS2 = Nothing
                tPNEIN3 = Nothing
                tPNAUS3 = Nothing
                PersonTimeModelNumber = ""
                tPNFARBE = -16777216
                tPNAENDDAT = Nothing
                PersonChangedUser = ""
                tPNPICPATH = ""
            End If

            ' Like tPF_FIND, this returns True for a miss too, because success only means no
            ' exception occurred.
            tPN_FIND = True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_FIND = False
        End Try
    End Function

    Public Function tPN_UPDATE() As Boolean
        'Return.Error.Exit in [tblPersonal_OPEN]
        Try
            ' Same save path as tPF_UPDATE: a fresh builder for the staff adapter generates the
            ' write commands, then only changed rows are sent.
            SharedCommandBuilder = New OleDbCommandBuilder(PersonAdapter)
            PersonAdapter.Update(PersonTable)

            tPN_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_UPDATE = False
        End Try
    End Function

    Public Function tPN_CLOSE() As Boolean
        'Return.Error.Exit in [tblPersonal_OPEN]
        Try
            ' Disposes the staff objects. A later tPN_OPEN refills the table and sets its key
            ' again.
            PersonCommand.Dispose()
            PersonAdapter.Dispose()
            PersonTable.Clear()
            PersonTable.Dispose()

            tPN_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_CLOSE = False
        End Try
    End Function

    Public Function tPN_CLOSE_SQL() As Boolean
        'Return.Error.Exit in [tblPersonal_OPEN]
        Try
            ' Releases the objects used by tPN_OPEN_SQL, independent of the ones tPN_CLOSE
            ' releases.
            PersonDetailCommand.Dispose()
            PersonDetailAdapter.Dispose()
            PersonDetailTable.Clear()
            PersonDetailTable.Dispose()

            tPN_CLOSE_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonal_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPN_CLOSE_SQL = False
        End Try
    End Function
#End Region 'tblPersonal

#Region "tblPersonalKalender - Allgemeine Methoden"
    Public Function tPK_OPEN() As Boolean
        'Return.Error.Exit in [tblPersonalKalender_OPEN]
        Try
            ' Sets up the calendar table the same way as tPN_OPEN. Because it has no Clear, a
            ' repeated fill updates rows with matching keys and adds new ones.
            With PersonnelCalendarCommand
                .Connection = FileConnection
                .CommandText = "tblPersonalKalender"
                .CommandType = CommandType.TableDirect
            End With

            With PersonnelCalendarAdapter
                .SelectCommand = PersonnelCalendarCommand
            End With

            ' No PrimaryKey is set by hand here, so lookups rely entirely on the key AddWithKey
            ' reads from the database. tPK_FIND passes four key values: company, location, staff
            ' number and date.
            PersonnelCalendarAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey  'PrimaryKey bestimmen
            PersonnelCalendarAdapter.Fill(PersonnelCalendarTable)  'Holt auch PrimaryKey

            tPK_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonalKalender_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_OPEN = False
        End Try
    End Function

    Public Function tPK_OPEN_SQL() As Boolean
        'Return.Error.Exit in [tblPersonalKalender_FIND]
        Try
            'SQL ausführen
            With PersonnelCalendarDetailAdapter
                ' The adapter uses whatever PersonnelCalendarDetailCommand currently holds, so that
                ' command must be prepared before this call.
                .SelectCommand = PersonnelCalendarDetailCommand
            End With

            ' PersonnelCalendarDetailTable is not cleared here. Without a key in the table, rows from
            ' this fill are added after any rows already in it.
            PersonnelCalendarDetailAdapter.Fill(PersonnelCalendarDetailTable)

            tPK_OPEN_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonalKalender_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_OPEN_SQL = False
        End Try
    End Function

    Public Function tPK_FIND() As Boolean
        Try
            'Suche nach PrimaryKey
            PersonnelCalendarRow = PersonnelCalendarTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, PersonNumber, lngPcDATUM})

            ' On a hit, the key columns, the type and the remark are copied into shared fields. A
            ' null remark becomes "".
            If Not (PersonnelCalendarRow Is Nothing) Then
                tPKID = PersonnelCalendarRow("PKID")
                PersonnelCalendarClientNumber = PersonnelCalendarRow("PKMANR")
                tPKSTORT = PersonnelCalendarRow("PKSTORT")
                PersonnelCalendarPersonNumber = PersonnelCalendarRow("PKPNNR")
                tPKDATUM = PersonnelCalendarRow("PKDATUM")
                PersonnelCalendarType = PersonnelCalendarRow("PKTYP")

                If (PersonnelCalendarRow("PKBEMERK") Is System.DBNull.Value) Then
                    tPKBEMERK = ""
                Else
                    tPKBEMERK = PersonnelCalendarRow("PKBEMERK")
                End If
            Else
                ' tPKID = 0 is the only not-found signal. The other calendar fields keep their
                ' values from an earlier hit.
                tPKID = 0
            End If

            ' True means only that no exception occurred. Callers check tPKID to know whether an
            ' entry exists for this date.
            tPK_FIND = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonalKalender_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 51) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPK_FIND = False
        End Try
    End Function


#End Region 'tblPersonalKalender


End Class
