Option Strict Off
Option Explicit On

Imports System.IO.Path
Imports Microsoft.VisualBasic
Imports Microsoft.Win32.Registry
Imports System.Data.DataRow
Imports System.Data.OleDb
Imports System.Data


Partial Public Class Database

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' D A T E N B A N K - D E K L A R A T I O N E N   L O K A L   ( I M   P R O G R A M M O R D N E R )
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


    'Table tblEinstellungen
    ''' <summary>
    ''' Row found by the last tLE_FIND, or Nothing after a miss; edits made to it reach the database
    ''' only through tLE_UPDATE.
    ''' </summary>
    Public SettingRow As DataRow                                  ' DataRow   zu tblEinstellungen
    ''' <summary>
    ''' Copy of lngPcOBJNR when tLE_FIND finds a row, 0 when it does not, so callers test it for a
    ''' miss.
    ''' </summary>
    Public SettingObjectNumber As Long
    ''' <summary>
    ''' SettingField1 to SettingField5 mirror columns LEF01 to LEF05 of the found row; each is ""
    ''' when its column is DBNull or no row was found.
    ''' </summary>
    Public SettingField1 As String
    Public SettingField2 As String
    Public SettingField3 As String
    Public SettingField4 As String
    Public SettingField5 As String
    'END ablauf tblEinstellungen

    'Table tblEinsatzplan
    ''' <summary>
    ''' Set by tEP_FIND; Nothing after a miss.
    ''' </summary>
    Public ShiftPlanRow As DataRow                                  ' DataRow   zu tblEinsatzplan
    'SQL-Daten
    ''' <summary>
    ''' tEPMANR through tEPBEMERK receive the columns of the row found by tEP_FIND.
    ''' </summary>
    Public tEPMANR As String
    Public tEPSTORT As String
    ''' <summary>
    ''' Read from EPPNNR; distinct from PersonNumber, which is an input key of tEP_FIND.
    ''' </summary>
    Public ShiftPlanPersonNumber As String
    ''' <summary>
    ''' Set to 0 when tEP_FIND finds no row, which is how a caller detects a miss.
    ''' </summary>
    Public tEPDATUM As Long
    Public tEPVON As Integer
    Public tEPBIS As Integer
    ''' <summary>
    ''' Read from EPDATANZ; not reset on a miss.
    ''' </summary>
    Public tEPDATANZ As DateTime
    ''' <summary>
    ''' "" when EPBEMERK is DBNull or no row is found.
    ''' </summary>
    Public tEPBEMERK As String
    'END ablauf tblEinsatzplan

    'Table tblFeiertage
    Public HolidayRow As DataRow                                  ' DataRow   zu tblFeiertage
    ''' <summary>
    ''' Read from FTLFDNR; 0 after a miss.
    ''' </summary>
    Public HolidaySequence As Long
    ''' <summary>
    ''' Holds Date's default value after a miss.
    ''' </summary>
    Public tFTDATUM As Date
    Public HolidayDescription As String
    ''' <summary>
    ''' 0 when FTANF is DBNull or no row is found.
    ''' </summary>
    Public tFTANF As Integer
    ''' <summary>
    ''' Input: the caller sets this as the third key value before calling tFT_FIND; it is a Long,
    ''' unlike the Date held in tFTDATUM.
    ''' </summary>
    Public tFTDATLNG As Long
    'END ablauf tblFeiertage

    'Table tblParameter
    'SQL-Daten
    'END ablauf tblParameter

    'Table tblKostenstelle
    Public CostCenterRow As DataRow                                  ' DataRow   zu tblKostenstelle
    ''' <summary>
    ''' Input key for tKS_FIND, set by the caller.
    ''' </summary>
    Public CostCenterNumber As String
    ''' <summary>
    ''' Output of tKS_FIND: KSBEZ of the found row, or the fixed text "F E H L T" on a miss.
    ''' </summary>
    Public CostCenterDescription As String
    'END ablauf tblKostenstelle


    '######################################################################################################
    ' T A B L E   t b l E i n s a t z p l a n
    '######################################################################################################

    Public Function tEP_FIND() As Boolean
        ' Looks up one shift-plan row by strPcMANR, strPcSTORT, PersonNumber, lngPcDATUM and
        ' intPcVONUHR and copies its columns into the t fields; the return value reports only
        ' whether an exception occurred, not whether a row was found.
        Try
            ' Rows.Find needs a primary key on ShiftPlanTable with exactly five columns matching
            ' these values in type and order; otherwise it throws and the method returns False.
            ShiftPlanRow = ShiftPlanTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, PersonNumber, lngPcDATUM, intPcVONUHR})
            If Not ShiftPlanRow Is Nothing Then
                ' With Option Strict Off these assignments convert Object values at run time; only
                ' EPBEMERK is checked for DBNull, so DBNull in any other column throws and ends in
                ' the Catch.
                tEPMANR = ShiftPlanRow("EPMANR")
                tEPSTORT = ShiftPlanRow("EPSTORT")
                ShiftPlanPersonNumber = ShiftPlanRow("EPPNNR")
                tEPDATUM = ShiftPlanRow("EPDATUM")
                tEPDATANZ = ShiftPlanRow("EPDATANZ")
                tEPVON = ShiftPlanRow("EPVON")
                tEPBIS = ShiftPlanRow("EPBIS")
                If Not (ShiftPlanRow("EPBEMERK") Is System.DBNull.Value) Then
                    tEPBEMERK = ShiftPlanRow("EPBEMERK")
                Else : tEPBEMERK = ""
                End If


            Else
                ' On a miss only tEPBEMERK and tEPDATUM are reset; tEPMANR, tEPVON and the rest
                ' keep the values of an earlier hit, so callers must test tEPDATUM = 0 before
                ' reading them.
                tEPBEMERK = ""
                tEPDATUM = 0
            End If
            tEP_FIND = True
        Catch ex As Exception
            ' Every method here reports failure the same way: the text is composed into
            ' strPcERRMES with only the last 50 characters of the stack trace, shown in a modal
            ' box, and False is returned, so exceptions inside the Try do not reach the caller.
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tEP_FIND = False
        End Try
    End Function

    ''' <summary>
    ''' Writes the pending changes of ShiftPlanTable back through ShiftPlanAdapter.
    ''' </summary>
    Public Function tEP_UPDATE() As Boolean
        Try
            ' Creating the builder attaches it to the adapter, so Update can generate INSERT,
            ' UPDATE and DELETE statements from the SelectCommand; this needs the selected table
            ' to expose a primary key or unique column.
            SharedCommandBuilder = New OleDbCommandBuilder(ShiftPlanAdapter)
            ' Only rows in the Added, Modified or Deleted state are sent, and successful rows are
            ' accepted, so a second call right after sends nothing; a concurrency or constraint
            ' failure throws and returns False.
            ShiftPlanAdapter.Update(ShiftPlanTable)
            tEP_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tEP_UPDATE = False
        End Try
    End Function


    ''' <summary>
    ''' Releases the command, adapter and table of the main shift-plan set.
    ''' </summary>
    Public Function tEP_CLOSE() As Boolean
        Try
            ' A failure at any step, such as a field that is Nothing, skips the later steps; the
            ' fields keep pointing at the disposed objects.
            ShiftPlanCommand.Dispose()
            ShiftPlanAdapter.Dispose()
            ' Clear drops the rows; Dispose on a DataTable does not remove them.
            ShiftPlanTable.Clear()
            ShiftPlanTable.Dispose()
            tEP_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tEP_CLOSE = False
        End Try
    End Function

    ''' <summary>
    ''' Same release sequence as tEP_CLOSE, applied to the Detail set.
    ''' </summary>
    Public Function tEP_CLOSE_SQL() As Boolean
        Try
            ShiftPlanDetailCommand.Dispose()
            ShiftPlanDetailAdapter.Dispose()
            ShiftPlanDetailTable.Clear()
            ShiftPlanDetailTable.Dispose()
            tEP_CLOSE_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tEP_CLOSE_SQL = False
        End Try
    End Function


    ''' <summary>
    ''' Same release sequence, applied to the ExtraDetail set.
    ''' </summary>
    Public Function tEP_CLOSE_SQL2() As Boolean
        Try
            ShiftPlanExtraDetailCommand.Dispose()
            ShiftPlanExtraDetailAdapter.Dispose()
            ShiftPlanExtraDetailTable.Clear()
            ShiftPlanExtraDetailTable.Dispose()
            tEP_CLOSE_SQL2 = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinsatzplan_CLOSE_SQL2: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tEP_CLOSE_SQL2 = False
        End Try
    End Function

    '################################################################################################
    ' T A B L E   t b l F e i e r t a g e   I M   B A C K - O F F I C E 
    '################################################################################################

    Public Function tFT_OPEN() As Boolean

        ' Loads the whole tblFeiertage table through FileConnection into HolidayTable.
        Try
            'Table tblFeiertage
            With HolidayCommand
                .Connection = FileConnection
                .CommandText = "tblFeiertage"
                ' TableDirect makes the provider read the table named in CommandText directly,
                ' without an SQL statement.
                .CommandType = CommandType.TableDirect
            End With

            With HolidayAdapter
                .SelectCommand = HolidayCommand             ' Command zuweisen
            End With

            ' AddWithKey copies the primary key from the source, which the three-value Rows.Find
            ' in tFT_FIND requires; with a key in place, a repeated Fill updates matching rows
            ' instead of adding duplicates.
            HolidayAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey ' Schema abrufen 
            ' Fill opens FileConnection if it is closed and closes it again afterwards; a
            ' connection that was already open is left open.
            HolidayAdapter.Fill(HolidayTable)

            tFT_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblFeiertage_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_OPEN = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the command returned by CRECOMM for strPcSQL, strPcMANR, strPcSTORT, lngPcANFDAT and
    ''' lngPcENDDAT and fills HolidayDetailTable with the result.
    ''' </summary>
    Public Function tFT_OPEN_SQL() As Boolean
        ' This call is outside the Try, so any exception from CRECOMM propagates to the caller
        ' instead of producing the message box.
        HolidayDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT, lngPcANFDAT, lngPcENDDAT)

        Try
            With HolidayDetailAdapter
                .SelectCommand = HolidayDetailCommand             ' Command zuweisen
            End With

            ' MissingSchemaAction keeps its default here, so the detail table gets columns but no
            ' primary key and cannot be searched with Rows.Find; rows are appended to any already
            ' present.
            HolidayDetailAdapter.Fill(HolidayDetailTable)

            tFT_OPEN_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblFeiertage_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_OPEN_SQL = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up one holiday by strPcMANR, strPcSTORT and tFTDATLNG and copies its columns into the
    ''' holiday fields.
    ''' </summary>
    Public Function tFT_FIND() As Boolean
        Try
            HolidayRow = HolidayTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, tFTDATLNG})
            If Not HolidayRow Is Nothing Then
                HolidaySequence = HolidayRow("FTLFDNR")
                tFTDATUM = HolidayRow("FTDATUM")
                HolidayDescription = HolidayRow("FTBEZ")
                ' FTANF is the only column checked for DBNull; a null FTLFDNR, FTDATUM or FTBEZ
                ' throws during conversion.
                If Not (HolidayRow("FTANF") Is System.DBNull.Value) Then
                    tFTANF = HolidayRow("FTANF")
                Else : tFTANF = 0
                End If
            Else
                ' Unlike tEP_FIND, a miss resets all four outputs, so HolidaySequence = 0 marks
                ' that no holiday matched; for example, a tFTDATLNG not in the table gives 0,
                ' Date's default, "" and 0.
                HolidaySequence = 0
                tFTDATUM = Nothing
                HolidayDescription = ""
                tFTANF = 0
            End If
            tFT_FIND = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblFeiertage_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_FIND = False
        End Try
    End Function

    ''' <summary>
    ''' Saves HolidayTable changes; the builder generates statements from the TableDirect select on
    ''' tblFeiertage.
    ''' </summary>
    Public Function tFT_UPDATE() As Boolean
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(HolidayAdapter)
            HolidayAdapter.Update(HolidayTable)
            tFT_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblFeiertrage_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_UPDATE = False
        End Try
    End Function

    ''' <summary>
    ''' Releases the holiday set opened by tFT_OPEN.
    ''' </summary>
    Public Function tFT_CLOSE() As Boolean
        Try
            HolidayCommand.Dispose()
            HolidayAdapter.Dispose()
            HolidayTable.Clear()
            HolidayTable.Dispose()
            tFT_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblFeiertage_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_CLOSE = False
        End Try
    End Function

    ''' <summary>
    ''' Releases the detail set filled by tFT_OPEN_SQL.
    ''' </summary>
    Public Function tFT_CLOSE_SQL() As Boolean
        Try
            HolidayDetailCommand.Dispose()
            HolidayDetailAdapter.Dispose()
            HolidayDetailTable.Clear()
            HolidayDetailTable.Dispose()
            tFT_CLOSE_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblPersonalKalender_CLOSE_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tFT_CLOSE_SQL = False
        End Try
    End Function

    '################################################################################################
    ' T A B L E   T b l K o s t e n s t e l l e   I M   B A C K - O F F I C E   
    '################################################################################################

    Public Function tKS_OPEN() As Boolean
        Try
            ' Clearing first means each call reloads the full cost-centre table instead of merging
            ' into earlier rows; any unsaved edits in CostCenterTable are lost.
            CostCenterTable.Clear()
            'Table tblKostenstelle
            With CostCenterCommand
                .Connection = FileConnection
                .CommandText = "tblKostenstelle"
                .CommandType = System.Data.CommandType.TableDirect
            End With
            With CostCenterAdapter
                .SelectCommand = CostCenterCommand                       ' Command zuweisen
            End With

            ' The key info is needed by the three-value Rows.Find in tKS_FIND.
            CostCenterAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey ' Schema abrufen 
            CostCenterAdapter.Fill(CostCenterTable)

            tKS_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKS_OPEN = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the CRECOMM command for strPcSQL, strPcMANR and strPcSTORT into CostCenterDetailTable;
    ''' as in tFT_OPEN_SQL, CRECOMM is called outside the Try and the filled table has no primary
    ''' key.
    ''' </summary>
    Public Function tKS_OPEN_SQL() As Boolean
        CostCenterDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)
        Try

            With CostCenterDetailAdapter
                .SelectCommand = CostCenterDetailCommand                       ' Command zuweisen
            End With

            ' Rows are appended, so calling twice without tKSF_CLOSE in between repeats them in
            ' the table.
            CostCenterDetailAdapter.Fill(CostCenterDetailTable)

            tKS_OPEN_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKS_OPEN_SQL = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up a cost centre by strPcMANR, strPcSTORT and CostCenterNumber and sets
    ''' CostCenterDescription.
    ''' </summary>
    Public Function tKS_FIND() As Boolean
        Try
            CostCenterRow = CostCenterTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, CostCenterNumber})

            If Not CostCenterRow Is Nothing Then

                ' KSBEZ is read without a DBNull check, so a null description throws and returns
                ' False.
                CostCenterDescription = CostCenterRow("KSBEZ")
            Else
                ' A miss still returns True and the fixed text lets the caller show it directly;
                ' for example, a CostCenterNumber absent from the table yields "F E H L T" as the
                ' description.
                CostCenterDescription = "F E H L T"
            End If
            tKS_FIND = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKS_FIND = False
        End Try
    End Function

    ''' <summary>
    ''' Saves CostCenterTable changes; because tKS_OPEN clears the table, saving must happen before
    ''' reopening.
    ''' </summary>
    Public Function tKS_UPDATE() As Boolean
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(CostCenterAdapter)
            CostCenterAdapter.Update(CostCenterTable)
            tKS_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKS_UPDATE = False
        End Try
    End Function

    ''' <summary>
    ''' Releases the set loaded by tKS_OPEN.
    ''' </summary>
    Public Function tKS_CLOSE() As Boolean
        Try
            CostCenterCommand.Dispose()
            CostCenterAdapter.Dispose()
            CostCenterTable.Clear()
            CostCenterTable.Dispose()
            tKS_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKS_CLOSE = False
        End Try
    End Function

    ''' <summary>
    ''' Releases the detail set filled by tKS_OPEN_SQL.
    ''' </summary>
    Public Function tKSF_CLOSE() As Boolean
        Try
            CostCenterDetailCommand.Dispose()
            CostCenterDetailAdapter.Dispose()
            CostCenterDetailTable.Clear()
            CostCenterDetailTable.Dispose()
            tKSF_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKostenstelle_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tKSF_CLOSE = False
        End Try
    End Function
    '################################################################################################
    ' T A B L E   t b l E i n s t e l l u n g e n   I M   L O K A L E N   A R B E I T S V E R Z E I C H N I S 
    '################################################################################################

    Public Function tLE_OPEN() As Boolean
        ' Loads the local settings table through the Shared LocalConnection, independent of
        ' FileConnection.
        Try
            'Table tblEinstellungen
            With SettingCommand
                .Connection = LocalConnection
                .CommandText = "tblEinstellungen"
                .CommandType = CommandType.TableDirect
            End With

            With SettingAdapter
                .SelectCommand = SettingCommand             ' Command zuweisen
            End With

            ' The key here is the single column that tLE_FIND searches with lngPcOBJNR.
            SettingAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey ' Schema abrufen 
            SettingAdapter.Fill(SettingTable)

            tLE_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinstellungen(lokal)_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tLE_OPEN = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the settings row for lngPcOBJNR and copies LEF01 to LEF05 into SettingField1 to
    ''' SettingField5.
    ''' </summary>
    Public Function tLE_FIND() As Boolean

        Try
            ' Clearing all five first gives "" for a miss and for any DBNull column, because the
            ' assignments below are conditional; for example, a row with only LEF01 and LEF03 set
            ' leaves SettingField2, SettingField4 and SettingField5 as "".
            SettingField1 = "" : SettingField2 = "" : SettingField3 = "" : SettingField4 = "" : SettingField5 = ""
            SettingRow = SettingTable.Rows.Find(New Object() {lngPcOBJNR})
            If Not SettingRow Is Nothing Then
                SettingObjectNumber = lngPcOBJNR
                If Not (SettingRow("LEF01") Is System.DBNull.Value) Then SettingField1 = SettingRow("LEF01")
                If Not (SettingRow("LEF02") Is System.DBNull.Value) Then SettingField2 = SettingRow("LEF02")
                If Not (SettingRow("LEF03") Is System.DBNull.Value) Then SettingField3 = SettingRow("LEF03")
                If Not (SettingRow("LEF04") Is System.DBNull.Value) Then SettingField4 = SettingRow("LEF04")
                If Not (SettingRow("LEF05") Is System.DBNull.Value) Then SettingField5 = SettingRow("LEF05")
            Else
                ' SettingObjectNumber = 0 is the only miss marker; the return value stays True.
                SettingObjectNumber = 0
            End If
            tLE_FIND = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinstellungen(lokal)_FIND: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tLE_FIND = False
        End Try
    End Function

    ''' <summary>
    ''' Saves SettingTable changes over LocalConnection through a freshly built command builder.
    ''' </summary>
    Public Function tLE_UPDATE() As Boolean
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(SettingAdapter)
            SettingAdapter.Update(SettingTable)
            tLE_UPDATE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinstellungen(lokal)_UPDATE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tLE_UPDATE = False
        End Try
    End Function

    ''' <summary>
    ''' Releases the settings set; only command, adapter and table are disposed, so LocalConnection
    ''' keeps its open or closed state.
    ''' </summary>
    Public Function tLE_CLOSE() As Boolean
        Try
            SettingCommand.Dispose()
            SettingAdapter.Dispose()
            SettingTable.Clear()
            SettingTable.Dispose()
            tLE_CLOSE = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblEinstellungen(lokal)_CLOSE: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tLE_CLOSE = False
        End Try
    End Function

    '################################################################################################
    ' T A B L E   t b l P a r a m e t e r   i m   B a c k - O f f i c e 
    '################################################################################################

    Public Function tPF_OPEN() As Boolean

        ' Loads the whole tblParameter table with key info into ProfileTable through
        ' FileConnection.
        Try
            'Table tblParameter
            With ProfileCommand
                .Connection = FileConnection
                .CommandText = "tblParameter"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            With ProfileAdapter
                .SelectCommand = ProfileCommand             ' Command zuweisen
            End With

            ProfileAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey ' Schema abrufen 
            ProfileAdapter.Fill(ProfileTable)
            tPF_OPEN = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter(QTMFIL10)_OPEN: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPF_OPEN = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the CRECOMM command for strPcSQL, strPcMANR and strPcSTORT into ProfileDetailTable; the
    ''' CRECOMM call is outside the Try and the result has no primary key.
    ''' </summary>
    Public Function tPF_OPEN_SQL() As Boolean
        ProfileDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)

        Try
            With ProfileDetailAdapter
                .SelectCommand = ProfileDetailCommand             ' Command zuweisen
            End With

            ' Rows are appended to those already in ProfileDetailTable.
            ProfileDetailAdapter.Fill(ProfileDetailTable)
            tPF_OPEN_SQL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblParameter(QTMFIL10)_OPEN_SQL: " & ex.Message & vbLf & "Reason: " & Right(ex.StackTrace, 50) & vbLf & "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            tPF_OPEN_SQL = False
        End Try
    End Function


End Class
