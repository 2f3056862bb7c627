' Loads several tables of an OLE DB file database into DataTables held by the shared Database
' class, copies single records into public fields, and writes edits back. For most tables, an OPEN
' or READ method points a TableDirect command at the whole table and fills a DataTable with key
' schema. A FIND method then looks up one row by primary key, using a field or shared value as the
' key, and copies its columns into fields. An UPDATE method lets an OleDbCommandBuilder derive the
' write commands and saves pending changes, and a CLOSE method disposes the command and adapter
' and empties the table. The _OPEN_SQL methods fill separate detail tables from a second command.
' Callers must open a table before find or update, and every method reports failure by storing a
' text in strPcERRMES, showing a message box and returning False.
Option Explicit On
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class Database

#Region "Class-Variablen"
#Region "tblAccessControl"

    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare DataRows
    Public AccessControlRow As DataRow

    ' Declare und Init Command für SQL (XML-Files)

    ' Declare DataAdapter für SQL (XML-Files)

    ' Declare DataTable für SQL (XML-Files)

    ' Declare DataTable-Felder
    ' tblAccessControl
    Public tACTYP As Byte
    ''' <summary>
    ''' Filled from ACNAME by tAC_FIND and tAC_READ; unlike the seven flags below, this field,
    ''' tACTYP and tACOBJ keep their previous values when no row matches.
    ''' </summary>
    Public tACNAME As String
    ''' <summary>
    ''' Holds ACOBJEKT converted with CInt, so the stored value must fit Int32; a larger one raises
    ''' an exception that ends in a False result.
    ''' </summary>
    Public tACOBJ As Long
    ''' <summary>
    ''' These seven flags come straight from the matching row; when no row matches the key, tAC_FIND
    ''' and tAC_READ set every one of them to True.
    ''' </summary>
    Public tACOFF As Boolean
    Public tACAEN As Boolean
    Public tACLOE As Boolean
    ''' <summary>
    ''' Set from column ACNEU, and AccessControlPrint below from ACDRU; the field names differ from
    ''' the column names, so search by the column when tracing a value.
    ''' </summary>
    Public AccessControlNew As Boolean
    Public tACTEIL As Boolean
    Public AccessControlPrint As Boolean
    Public tACEXP As Boolean

#End Region

#Region "tblKennwort"
    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare DataRows
    Public PasswordRow As DataRow

    ' Declare und Init Command für SQL (XML-Files)

    ' Declare DataAdapter für SQL (XML-Files)

    ' Declare DataTable für SQL (XML-Files)

    ' Declare DataTable-Felder
    ' tblKennwort
    Public PasswordSequence As Int32
    ''' <summary>
    ''' Serves as both the lookup key and a result of tKW_FIND: the caller sets it before the call,
    ''' and it is overwritten with the stored KWNAME on a hit or with an empty string on a miss.
    ''' </summary>
    Public tKWNAME As String
    ''' <summary>
    ''' Filled from KWKENN via ToString, so a null column yields an empty string rather than an
    ''' exception.
    ''' </summary>
    Public PasswordCode As String
    Public PasswordClientNumber As String
    ''' <summary>
    ''' Filled from KWSTORT, like KWMANR above via ToString; reset to an empty string when tKW_FIND
    ''' finds no row.
    ''' </summary>
    Public tKWSTORT As String
#End Region

#Region "tblLizenz"
    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare DataRows
    Public LicenseRow As DataRow

    ' Declare DataTable-Felder
    ' tblLizenz
    Public LicenseKey As String
#End Region

#Region "tblStandort"
    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare DataRows
    Public LocationRow As DataRow

    ' Declare DataTable-Felder
    ' tblStandort
    Public tSONR As String
    ''' <summary>
    ''' Set by tSO_FIND from SOBEZ; it is an empty string when no row matches tSONR and the text F E
    ''' H L T when the row exists but the column is null, so callers can tell the two cases apart.
    ''' </summary>
    Public tSOBEZ As String
    ''' <summary>
    ''' Same pattern for SOBULA, with XX standing for a null column and an empty string for a
    ''' missing row.
    ''' </summary>
    Public tSOBULA As String
#End Region

#Region "tblStempeluhr"
    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare DataRows
    Public TimeClockRow As DataRow

    ' Declare und Init Command für SQL (XML-Files)

    ' Declare DataAdapter für SQL (XML-Files)

    ' Declare DataTable für SQL (XML-Files)

    ' Declare DataTable-Felder
    ' tblStempeluhr
    Public tSUMANR As String
    ''' <summary>
    ''' These fields receive the tblStempeluhr row found for tSUNR; tSUMANR and tSUSTORT use
    ''' ToString, so a null column becomes an empty string.
    ''' </summary>
    Public tSUSTORT As String
    ''' <summary>
    ''' Key for tSU_FIND and reset to an empty string when no row matches, so after a miss the
    ''' searched number is no longer held here.
    ''' </summary>
    Public tSUNR As String
    Public tSUBEZ As String
    ''' <summary>
    ''' Nothing assigned to this DateTime gives its default value, which tSU_FIND uses both for a
    ''' null SUTRANSDAT and for a missing row.
    ''' </summary>
    Public tSUTRANSDAT As DateTime
    ''' <summary>
    ''' False both when the row's SUDEAKTIV is False and when no row is found.
    ''' </summary>
    Public tSUDEAKTIV As Boolean
#End Region

#Region "tblUrlaubsantrag"
    ' Declare Command

    ' Declare DataAdapter

    ' Declare DataTable

    ' Declare und Init Command für SQL (XML-Files)

    ' Declare DataAdapter für SQL (XML-Files)

    ' Declare DataTable für SQL (XML-Files)
#End Region

#Region "Commandbuilder"
#End Region
#End Region

#Region "SUBs und FUNCTIONs tblAccessControl"
    '********************************************************************************************************
    '* FUNCTION     :   tACFIND()
    '* USE          :   Öffnet die DB tblAccessControl mit tACREADalle Datensätze und liest den passenden
    '*                  AccessControll-Datensatzes
    '********************************************************************************************************
    Public Function tAC_FIND() As Boolean
        ' Looks up the row for type 2, the current user strPcUSER and the object number lngPcOBJNR
        ' in AccessControlTable as it stands; it loads nothing itself, and a table without a
        ' primary key makes Find throw, ending in the catch block and a False result.
        Try
            '  Datenrow finden
            AccessControlRow = AccessControlTable.Rows.Find(New Object() {2, strPcUSER, lngPcOBJNR})

            'Wenn Datensatz gefunden wurde dann
            If Not AccessControlRow Is Nothing Then
                ' The key order is ACTYP, ACNAME, ACOBJEKT, matching the PrimaryKey set in
                ' tAC_READ; for user U1 and object 7 the row holding 2, U1 and 7 is the one copied
                ' here.
                tACTYP = CByte(AccessControlRow.Item("ACTYP"))
                tACNAME = CStr(AccessControlRow.Item("ACNAME"))
                tACOBJ = CInt(AccessControlRow.Item("ACOBJEKT"))
                ' CBool throws on a DBNull column, which ends in the catch block with a False
                ' return while the fields assigned before it are already overwritten.
                tACOFF = CBool(AccessControlRow.Item("ACOFF"))
                tACAEN = CBool(AccessControlRow.Item("ACAEN"))
                tACLOE = CBool(AccessControlRow.Item("ACLOE"))
                AccessControlNew = CBool(AccessControlRow.Item("ACNEU"))
                tACTEIL = CBool(AccessControlRow.Item("ACTEIL"))
                AccessControlPrint = CBool(AccessControlRow.Item("ACDRU"))
                tACEXP = CBool(AccessControlRow.Item("ACEXP"))
            Else
                'Kein Komplett-Zugriff vorhanden
                tACOFF = True
                ' The fallback leaves tACTYP, tACNAME and tACOBJ unchanged from any earlier
                ' lookup, so only the flags describe the outcome of this call.
                tACAEN = True
                tACLOE = True
                AccessControlNew = True
                tACTEIL = True
                AccessControlPrint = True
                tACEXP = True
            End If

            ' True only means no exception occurred; whether a row was found is visible through
            ' AccessControlRow being Nothing.
            Return True
        Catch ex As Exception
            ' The message keeps only the last 50 characters of the stack trace via Right, and the
            ' text remains in strPcERRMES after the box is closed.
            strPcERRMES = "QTMEXC10/Error tblAccessControl_FIND: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            ' The box is modal, so the calling code waits until the user confirms before it
            ' receives False.
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tACREAD()
    '* USE          :   Öffnet die DB töblAccessControl
    '* CALLED FROM  :   clsMAIN.itERSTELLE_UA
    '********************************************************************************************************
    Public Function tAC_READ() As Boolean
        ' Does the full cycle in one call: empties the table, reads tblAccessControl, sets the
        ' key, copies the row for the current user and object into the fields, and then empties
        ' and disposes the table again, so only the fields carry the result.
        Try
            ' Clearing first keeps rows from an earlier fill from being merged with the new ones.
            AccessControlTable.Clear()

            '  tblAccessControl-Command initialisieren
            With AccessControlCommand
                .Connection = FileConnection
                ' With TableDirect the command text is a table name, and the provider returns
                ' every row and column of that table.
                .CommandText = "tblAccessControl"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblAccessControl-DatenAdapter initialisieren
            With AccessControlAdapter
                .SelectCommand = AccessControlCommand
            End With
            ' AddWithKey makes Fill take over the key and column schema from the source, which
            ' Rows.Find and a later OleDbCommandBuilder rely on.
            AccessControlAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            AccessControlAdapter.Fill(AccessControlTable)
            ' Primary Key dritt Part
            AccessControlTable.PrimaryKey = New DataColumn() {AccessControlTable.Columns("ACTYP"), AccessControlTable.Columns("ACNAME"), AccessControlTable.Columns("ACOBJEKT")}

            '  Datenrow finden
            AccessControlRow = AccessControlTable.Rows.Find(New Object() {2, strPcUSER, lngPcOBJNR})

            'Wenn Datensatz gefunden wurde dann
            If Not AccessControlRow Is Nothing Then
                ' The explicit three-column key set before the Find replaces whatever key Fill
                ' brought in, so the lookup matches on type, name and object together.
                tACTYP = CByte(AccessControlRow.Item("ACTYP"))
                tACNAME = CStr(AccessControlRow.Item("ACNAME"))
                tACOBJ = CInt(AccessControlRow.Item("ACOBJEKT"))
                tACOFF = CBool(AccessControlRow.Item("ACOFF"))
                tACAEN = CBool(AccessControlRow.Item("ACAEN"))
                tACLOE = CBool(AccessControlRow.Item("ACLOE"))
                AccessControlNew = CBool(AccessControlRow.Item("ACNEU"))
                tACTEIL = CBool(AccessControlRow.Item("ACTEIL"))
                AccessControlPrint = CBool(AccessControlRow.Item("ACDRU"))
                tACEXP = CBool(AccessControlRow.Item("ACEXP"))
            Else
                'Kein Komplett-Zugriff vorhanden, deshalb alles freigeben
                tACOFF = True
                ' As in tAC_FIND, a missing row sets all seven flags to True.
                tACAEN = True
                tACLOE = True
                AccessControlNew = True
                tACTEIL = True
                AccessControlPrint = True
                tACEXP = True
            End If

            ' Releasing the command, adapter and rows here means a later tAC_FIND searches an
            ' empty table and takes its fallback unless the table is filled again.
            AccessControlCommand.Dispose()
            AccessControlAdapter.Dispose()
            AccessControlTable.Clear()
            AccessControlTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAccessControl_FIND: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tACOPEN_SQL()
    '* USE          :   Öffnet eine XML-SQL-Datei
    '* CALLED FROM  :   clsAC.acPRO_change()
    '********************************************************************************************************
    Public Function tAC_OPEN_SQL() As Boolean

        ' Fills the detail table from whatever command AccessControlDetailCommand holds at call
        ' time; this method does not set or change that command, so the caller prepares it first.
        Try
            ' Clearing before Fill makes each call show only the current result instead of
            ' accumulating rows.
            AccessControlDetailTable.Clear()

            '  tblAccessControl-DatenAdapter initialisieren
            With AccessControlDetailAdapter
                .SelectCommand = AccessControlDetailCommand
            End With

            '  Datenrows initialisieren
            AccessControlDetailAdapter.Fill(AccessControlDetailTable)

            Return True
        Catch ex As Exception
            ' The tag after the fixed prefix identifies table and operation, here
            ' tblAccessControl_OPEN_SQL, so a shown message can be traced to its method.
            strPcERRMES = "QTMEXC10/Error tblAccessControl_OPEN_SQL: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tACUPDATE()
    '* USE          :   Schreibt die Änderungen in tblAccessControl zurück
    '********************************************************************************************************
    Public Function tAC_UPDATE() As Boolean
        ' Saves pending edits of AccessControlTable; the rows and the adapter's SelectCommand must
        ' still be set from a fill, because the command builder derives its INSERT, UPDATE and
        ' DELETE statements from that select.
        Try
            ' Creating the builder binds it to the adapter; the builder previously held in
            ' SharedCommandBuilder is replaced, and all UPDATE methods here share that one field.
            SharedCommandBuilder = New OleDbCommandBuilder(AccessControlAdapter)
            ' Update sends only rows whose RowState is Added, Modified or Deleted and accepts
            ' their changes afterwards; updating or deleting rows needs a primary key, and a
            ' concurrency conflict raises an exception that lands in the catch.
            AccessControlAdapter.Update(AccessControlTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAccessControl_UPDATE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    '********************************************************************************************************
    '* FUNCTION     :   tACCLOSE
    '* USE          :   Löscht alle Zugriffe auf tblAccessControl
    '* CALLED FROM  :   clsAC.Class_Terminate
    '********************************************************************************************************
    Public Function tAC_CLOSE() As Boolean

        ' Ends access to tblAccessControl by disposing the command and adapter and dropping all
        ' loaded rows; a FIND after this finds nothing.
        Try
            '  Schließt alle Zugriffe 
            AccessControlCommand.Dispose()
            AccessControlAdapter.Dispose()
            ' Clear removes the rows and discards their unsaved changes, but keeps the columns and
            ' key definition.
            AccessControlTable.Clear()
            AccessControlTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblAccessControl_CLOSE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region

#Region "SUBs und FUNCTIONs tblLizenz"
    '********************************************************************************************************
    '* FUNCTION     :   tLZOPEN
    '* USE          :   Öffnet die DB tblLizenzen
    '* CALLED FROM  :   clsLZ.Class_Terminate
    '********************************************************************************************************
    Public Function tLZ_OPEN() As Boolean


        ' Reads the license value once: loads tblLizenz, takes the row whose primary key equals 1,
        ' copies its LIZENZ column into LicenseKey and then releases the command, adapter and
        ' rows.
        Try

            '  tblLizenz-Command initialisieren
            With LicenseCommand
                .Connection = FileConnection
                .CommandText = "tblLizenz"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblLizenz-DatenAdapter initialisieren
            With LicenseAdapter
                .SelectCommand = LicenseCommand
            End With
            ' The key taken over by AddWithKey is what lets Rows.Find(1) work with a single value;
            ' without a key on the table Find throws and the method returns False.
            LicenseAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            LicenseAdapter.Fill(LicenseTable)

            '  Datenrow finden
            LicenseRow = LicenseTable.Rows.Find(1)

            'Wenn Datensatz gefunden wurde dann
            If Not LicenseRow Is Nothing Then
                ' A null LIZENZ becomes an empty string; when no row has key 1, LicenseKey keeps
                ' whatever value it had before.
                If LicenseRow("LIZENZ") Is DBNull.Value Then
                    LicenseKey = ""
                Else
                    LicenseKey = CStr(LicenseRow.Item("LIZENZ"))
                End If
            End If

            LicenseCommand.Dispose()
            LicenseAdapter.Dispose()

            ' After Clear, LicenseRow no longer belongs to the table, so LicenseKey is the value
            ' to use afterwards.
            LicenseTable.Clear()
            LicenseTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblLizenz_OPEN: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


#End Region

#Region "SUBs und FUNCTIONs tblKennwort"
    '********************************************************************************************************
    '* FUNCTION     :   tKWOPEN
    '* USE          :   Öffnet die DB tblKennwort
    '* CALLED FROM  :   clsKW.kwPRO_change
    '********************************************************************************************************
    Public Function tKW_OPEN() As Boolean

        ' Loads all of tblKennwort into PasswordTable and keeps it loaded, unlike tAC_READ, so
        ' that tKW_FIND and tKW_UPDATE can work on it until tKW_CLOSE.
        Try
            ' Clearing first means a repeated open replaces the rows rather than adding to them.
            PasswordTable.Clear()

            '  tblKennwort-Command initialisieren
            With PasswordCommand
                .Connection = FileConnection
                .CommandText = "tblKennwort"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblKennwort-DatenAdapter initialisieren
            With PasswordAdapter
                .SelectCommand = PasswordCommand
            End With
            ' Key schema from AddWithKey gives PasswordTable the primary key that tKW_FIND passes
            ' a single name value to.
            PasswordAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            PasswordAdapter.Fill(PasswordTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKennwort_OPEN: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tKWOPEN_SQL()
    '* USE          :   Öffnet eine XML-SQL-Datei
    '* CALLED FROM  :   clsKW.kwPRO_change, clsKW.kwPRO_WKA_DA
    '********************************************************************************************************
    Public Function tKW_OPEN_SQL() As Boolean
        ' Clearing and building the command run before the Try, so an exception from either
        ' reaches the caller directly instead of the message box.
        PasswordDetailTable.Clear()
        ' The detail command is rebuilt by CRECOMM from strPcSQL on each call, so the caller sets
        ' that text before calling.
        PasswordDetailCommand = CRECOMM(strPcSQL)
        Try
            '  tblKennwort-DatenAdapter initialisieren
            With PasswordDetailAdapter
                .SelectCommand = PasswordDetailCommand
            End With

            '  Datenrows initialisieren
            PasswordDetailAdapter.Fill(PasswordDetailTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKennwort_OPEN_SQL: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tKWUPDATE()
    '* USE          :   Schreibt die Änderungen in tblKennwort zurück
    '********************************************************************************************************
    Public Function tKW_UPDATE() As Boolean
        ' Writes back changes made to PasswordTable rows since the last fill or update, using
        ' commands generated from the tblKennwort TableDirect select.
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(PasswordAdapter)
            PasswordAdapter.Update(PasswordTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKennwort_UPDATE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tKWFIND
    '* USE          :   Liest den Kennwort-Datensatz
    '* CALLED FROM  :   clsKW.kwPRO_change
    '********************************************************************************************************
    Public Function tKW_FIND() As Boolean

        ' Uses the current tKWNAME as the single-column key; the rows must have been loaded by
        ' tKW_OPEN.
        Try

            '  Datenrow finden
            PasswordRow = PasswordTable.Rows.Find(New Object() {CStr(tKWNAME)})

            'Wenn Datensatz gefunden wurde dann
            If Not PasswordRow Is Nothing Then
                ' KWLFDNR goes through CInt, so a null there throws and ends in a False result,
                ' while the other columns use ToString and tolerate null.
                PasswordSequence = CInt(PasswordRow.Item("KWLFDNR"))
                tKWNAME = PasswordRow.Item("KWNAME").ToString
                PasswordCode = PasswordRow.Item("KWKENN").ToString
                PasswordClientNumber = PasswordRow.Item("KWMANR").ToString
                tKWSTORT = PasswordRow.Item("KWSTORT").ToString
            Else
                ' A miss clears every field including tKWNAME, so a caller that still needs the
                ' searched name must keep its own copy.
                PasswordSequence = 0
                tKWNAME = ""
                PasswordCode = ""
                PasswordClientNumber = ""
                tKWSTORT = ""
            End If

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKennwort_FIND: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tKWCLOSE
    '* USE          :   Löscht alle Zugriffe auf tblKennwort
    '* CALLED FROM  :   clsKW.kwPRO_change, clsKW.kwPRO_WKA_DA
    '********************************************************************************************************
    Public Function tKW_CLOSE() As Boolean

        ' Clearing the table drops unsaved edits, so tKW_UPDATE runs before this call when changes
        ' are to be kept.
        Try
            '  Schließt alle Zugriffe 
            PasswordCommand.Dispose()
            PasswordAdapter.Dispose()
            PasswordTable.Clear()
            PasswordTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblKennwort_CLOSE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function

#End Region

#Region "SUBs und FUNCTIONs tblStandort"
    '********************************************************************************************************
    '* FUNCTION     :   tSOOPEN
    '* USE          :   Öffnet die DB tblStandort
    '* CALLED FROM  :   clsSO.Class_Initialize
    '********************************************************************************************************
    Public Function tSO_OPEN() As Boolean

        ' Loads tblStandort into LocationTable and leaves it loaded for tSO_FIND and tSO_UPDATE
        ' until tSO_CLOSE.
        Try

            '  tblStandort-Command initialisieren
            With LocationCommand
                .Connection = FileConnection
                .CommandText = "tblStandort"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblStandort-DatenAdapter initialisieren
            With LocationAdapter
                .SelectCommand = LocationCommand
            End With
            ' Fill adds to rows already in LocationTable; with a key from AddWithKey, a row whose
            ' key already exists is refreshed in place instead of duplicated.
            LocationAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            LocationAdapter.Fill(LocationTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStandort_OPEN: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSOCLOSE
    '* USE          :   Löscht alle Zugriffe auf tblStandort
    '* CALLED FROM  :   clsSO.Class_Terminate
    '********************************************************************************************************
    Public Function tSO_CLOSE() As Boolean

        ' Clearing here discards unsaved edits, so tSO_UPDATE must run first when changes are to
        ' be kept.
        Try
            '  Schließt alle Zugriffe 
            LocationCommand.Dispose()
            LocationAdapter.Dispose()
            LocationTable.Clear()
            LocationTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStandort_CLOSE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSOUPDATE()
    '* USE          :   Schreibt die Änderungen in tblStandort zurück
    '********************************************************************************************************
    Public Function tSO_UPDATE() As Boolean
        ' Same save pattern as tAC_UPDATE, applied to LocationTable and its adapter.
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(LocationAdapter)
            LocationAdapter.Update(LocationTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStandort_UPDATE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSOFIND
    '* USE          :   Liest den Standort-Datensatz
    '* CALLED FROM  :   clsSO.Class_Initialize
    '********************************************************************************************************
    Public Function tSO_FIND() As Boolean

        ' Looks up tSONR in LocationTable, which tSO_OPEN must have filled; tSONR itself is only
        ' read and never reset.
        Try
            ' Resetting both results first means a miss leaves them empty, while a hit with null
            ' columns yields the placeholders below; a row with SOBEZ set and SOBULA null gives
            ' its SOBEZ text and XX.
            tSOBEZ = ""
            tSOBULA = ""
            '  Datenrow finden
            LocationRow = LocationTable.Rows.Find(CStr(tSONR))

            'Wenn Datensatz gefunden wurde dann
            If Not LocationRow Is Nothing Then
                If Not LocationRow.Item("SOBEZ") Is DBNull.Value Then
                    tSOBEZ = CStr(LocationRow.Item("SOBEZ"))
                Else
                    tSOBEZ = "F E H L T"
                End If
                If Not LocationRow.Item("SOBULA") Is DBNull.Value Then
                    tSOBULA = CStr(LocationRow.Item("SOBULA"))
                Else
                    tSOBULA = "XX"
                End If
            End If

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStandort_FIND: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#End Region

#Region "SUBs und FUNCTIONs tblStempeluhr"
    '********************************************************************************************************
    '* FUNCTION     :   tSUOPEN
    '* USE          :   Öffnet die DB tblStempeluhr
    '* CALLED FROM  :   clsSU.suPRO_change, clsSU.suPRO_WSU_WSU
    '********************************************************************************************************
    Public Function tSU_OPEN() As Boolean

        ' Loads tblStempeluhr into TimeClockTable and keeps it for tSU_FIND and tSU_UPDATE until
        ' tSU_CLOSE.
        Try

            '  tblStempeluhr-Command initialisieren
            With TimeClockCommand
                .Connection = FileConnection
                .CommandText = "tblStempeluhr"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblStempeluhr-DatenAdapter initialisieren
            With TimeClockAdapter
                .SelectCommand = TimeClockCommand
            End With
            ' AddWithKey supplies the single-column key that tSU_FIND searches with tSUNR.
            TimeClockAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            TimeClockAdapter.Fill(TimeClockTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStempeluhr_OPEN: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSUOPEN_SQL()
    '* USE          :   Öffnet eine XML-SQL-Datei
    '* CALLED FROM  :   clsSU.suPRO_change, clsSU.suPRO_WSU_WSU
    '********************************************************************************************************
    Public Function tSU_OPEN_SQL() As Boolean

        ' The detail command is built by CRECOMM from strPcSQL, strPcMANR and strPcSTORT before
        ' the Try, so those three shared values are set first and an exception here reaches the
        ' caller directly.
        TimeClockDetailCommand = CRECOMM(strPcSQL, strPcMANR, strPcSTORT)
        ' Clearing keeps each call's result separate from the previous one.
        TimeClockDetailTable.Clear()

        Try
            '  tblStempeluhr-DatenAdapter initialisieren
            With TimeClockDetailAdapter
                .SelectCommand = TimeClockDetailCommand
            End With

            '  Datenrows initialisieren
            TimeClockDetailAdapter.Fill(TimeClockDetailTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStempeluhr_OPEN_SQL: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSUFIND
    '* USE          :   Liest den gewünschten Datensatz
    '********************************************************************************************************
    Public Function tSU_FIND() As Boolean

        ' Finds the tSUNR row in TimeClockTable, filled by tSU_OPEN, and copies it into the tSU
        ' fields; on a miss every field including tSUNR is reset.
        Try
            '  Datenrow finden
            TimeClockRow = TimeClockTable.Rows.Find(New Object() {CStr(tSUNR)})

            'Wenn Datensatz gefunden wurde dann
            If Not TimeClockRow Is Nothing Then
                tSUMANR = TimeClockRow.Item("SUMANR").ToString
                tSUSTORT = TimeClockRow.Item("SUSTORT").ToString
                ' A null SUBEZ gives F E H L T, the same placeholder tSO_FIND uses, whereas a
                ' missing row gives an empty string.
                If Not TimeClockRow.Item("SUBEZ") Is DBNull.Value Then
                    tSUBEZ = CStr(TimeClockRow.Item("SUBEZ"))
                Else
                    tSUBEZ = "F E H L T"
                End If
                If Not TimeClockRow.Item("SUTRANSDAT") Is DBNull.Value Then
                    tSUTRANSDAT = CDate(TimeClockRow.Item("SUTRANSDAT"))
                Else
                    tSUTRANSDAT = Nothing
                End If
                ' CBool throws on a null SUDEAKTIV, so the column must hold a value for the lookup
                ' to succeed.
                If CBool(TimeClockRow.Item("SUDEAKTIV")) = True Then
                    tSUDEAKTIV = True
                Else
                    tSUDEAKTIV = False
                End If
            Else
                ' Resetting tSUNR as well means a caller that retries must set the number again.
                tSUNR = ""
                tSUMANR = ""
                tSUSTORT = ""
                tSUBEZ = ""
                tSUTRANSDAT = Nothing
                tSUDEAKTIV = False
            End If

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStempeluhr_FIND: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSUUPDATE()
    '* USE          :   Schreibt die Änderungen in tblStempeluhr zurück
    '********************************************************************************************************
    Public Function tSU_UPDATE() As Boolean
        ' Same save pattern as tAC_UPDATE, applied to TimeClockTable and its adapter.
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(TimeClockAdapter)
            TimeClockAdapter.Update(TimeClockTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStempeluhr_UPDATE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tSUCLOSE
    '* USE          :   Löscht alle Zugriffe auf tblStempeluhr
    '* CALLED FROM  :   clsSU.suPRO_change, clsSU.suPRO_WSU_WSU
    '********************************************************************************************************
    Public Function tSU_CLOSE() As Boolean

        ' Discards the loaded tblStempeluhr rows and any unsaved edits; tSU_UPDATE runs first to
        ' keep them.
        Try
            '  Schließt alle Zugriffe 
            TimeClockCommand.Dispose()
            TimeClockAdapter.Dispose()
            TimeClockTable.Clear()
            TimeClockTable.Dispose()

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblStempeluhr_CLOSE: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try
    End Function
#End Region

#Region "SUBs und FUNCTIONs tblUrlaubsantrag"
    '********************************************************************************************************
    '* FUNCTION     :   tUAOPEN()
    '* USE          :   Öffnet die DB töblUrlaubsantrag
    '* CALLED FROM  :   clsUA.uaPRO_change
    '********************************************************************************************************
    Public Function tUA_OPEN() As Boolean
        ' Loads tblUrlaubsantrag into LeaveRequestTable with key schema and leaves the rows in
        ' place for the caller.
        Try

            '  tblUrlaubsantrag-Command initialisieren
            With LeaveRequestCommand
                .Connection = FileConnection
                .CommandText = "tblUrlaubsantrag"
                .CommandType = System.Data.CommandType.TableDirect
            End With

            '  tblUrlaubsantrag-DatenAdapter initialisieren
            With LeaveRequestAdapter
                .SelectCommand = LeaveRequestCommand
            End With
            ' As in the other OPEN methods, Fill adds to existing rows, refreshing any with a
            ' matching key.
            LeaveRequestAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            '  Datenrows initialisieren
            LeaveRequestAdapter.Fill(LeaveRequestTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_OPEN: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    '********************************************************************************************************
    '* FUNCTION     :   tUAOPEN_SQL()
    '* USE          :   Öffnet eine XML-SQL-Datei
    '* CALLED FROM  :   clsUA.uaPRO_Change
    '********************************************************************************************************
    Public Function tUA_OPEN_SQL() As Boolean

        ' Clearing runs before the Try, so an exception there bypasses the message box; the fill
        ' then uses whatever LeaveRequestDetailCommand holds, which this method does not set.
        LeaveRequestDetailTable.Clear()

        Try
            '  tblUrlaubsantrag-DatenAdapter initialisieren
            With LeaveRequestDetailAdapter
                .SelectCommand = LeaveRequestDetailCommand
            End With

            '  Datenrows initialisieren
            LeaveRequestDetailAdapter.Fill(LeaveRequestDetailTable)

            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblUrlaubsantrag_OPEN_SQL: " & ex.Message & vbLf &
                       "Reason: " & Right(ex.StackTrace, 50) & vbLf &
                       "Source: " & ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region

End Class
