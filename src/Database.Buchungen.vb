Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class Database

    ' ==================================================== DATENBANK ====================================================

    ' #################################################### tblMELDUNGSTYPEN ####################################################
    ''' <summary>
    ''' Holds the result of the latest Rows.Find call in tMESFIND, and is Nothing after a search
    ''' that matched no row.
    ''' </summary>
    Private _mesRow As DataRow
    ''' <summary>
    ''' The tMES fields below are output slots: tMESFIND copies the matched row's columns into them,
    ''' and leaves them untouched when no row matches.
    ''' </summary>
    Public tMESOBJ As String
    Public tMESNR As String
    Public tMESTYP As String
    Public tMESHED As String
    Public tMESTX As String
    ''' <summary>
    ''' The eight flags and tMESSEC are read without a DBNull check, so a null in any of these
    ''' columns makes the conversion throw. tMESFIND then returns False after the earlier fields
    ''' were already overwritten.
    ''' </summary>
    Public tMESYES As Boolean
    Public tMESNO As Boolean
    Public tMESCAN As Boolean
    Public tMESOK As Boolean
    Public tMESSFY As Boolean
    Public tMESSFN As Boolean
    Public tMESSFC As Boolean
    Public tMESSFO As Boolean
    Public tMESSEC As Integer                          ' number


    ' #################################################### tblCaption ####################################################
    Private _captionRow As DataRow
    ''' <summary>
    ''' tCA_FIND fills it from CAOBJ. Together with tCANR and tCALNG it echoes the key of the
    ''' caption that was found.
    ''' </summary>
    Public CaptionObject As Long
    Public tCANR As Integer
    Public tCALNG As String
    Public CaptionHelp As String
    Public tCACAP As String
    ' #################################################Statusleiste
    Public Function tMESFIND(ByVal lngtmesOBJ As Long, ByVal inttmesNR As Integer, ByVal strtmesTYP As String) As Boolean
        Try
            ' The array must list the key values in the order of the table's primary key columns,
            ' because each value is compared against the key column at the same position.
            _mesRow = _mesTable.Rows.Find(New Object() {lngtmesOBJ, inttmesNR, strtmesTYP})
            If Not _mesRow Is Nothing Then
                tMESOBJ = _mesRow("MESOBJ")
                tMESNR = _mesRow("MESNR")
                tMESTYP = _mesRow("MESTYP")
                ' Nullable text columns map to an empty string, so callers can use the header and
                ' text without null checks.
                If _mesRow("MESHED") Is System.DBNull.Value Then
                    tMESHED = ""
                Else
                    tMESHED = _mesRow("MESHED")
                End If
                If _mesRow("MESTX") Is System.DBNull.Value Then
                    tMESTX = ""
                Else
                    tMESTX = _mesRow("MESTX")
                End If
                tMESYES = _mesRow("MESYES")
                tMESNO = _mesRow("MESNO")
                tMESCAN = _mesRow("MESCAN")
                tMESOK = _mesRow("MESOK")
                tMESSFY = _mesRow("MESSFY")
                tMESSFN = _mesRow("MESSFN")
                tMESSFC = _mesRow("MESSFC")
                tMESSFO = _mesRow("MESSFO")
                tMESSEC = _mesRow("MESSEC")
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Follows the pattern of tMESFIND, for captions keyed by object, number and language. Here,
    ''' though, a thrown exception is reported in a message box before False is returned, while a
    ''' key that is simply absent returns False silently. CaptionHelp and tCACAP become empty
    ''' strings for null columns, but CAOBJ, CANR and CALNG are converted directly.
    ''' </summary>
    Public Function tCA_FIND(ByVal lngOBJ As Long, ByVal intNR As Integer, ByVal strSPRACHE As String) As Boolean

        Try
            _captionRow = _captionTable.Rows.Find(New System.Object() {lngOBJ, intNR, strSPRACHE})      ' tCA_FIND
            If Not _captionRow Is Nothing Then
                CaptionObject = _captionRow("CAOBJ")
                tCANR = _captionRow("CANR")
                tCALNG = _captionRow("CALNG")                      '   x
                If _captionRow("CAHLP") Is System.DBNull.Value Then
                    CaptionHelp = ""
                Else
                    CaptionHelp = _captionRow("CAHLP")
                End If
                If _captionRow("CACAP") Is System.DBNull.Value Then
                    tCACAP = ""
                Else
                    tCACAP = _captionRow("CACAP")                      '   x Überschriften
                End If
                Return True
            End If
            Return False
        Catch e As Exception
            ' Right keeps only the last 50 characters of the stack trace, or the whole trace when
            ' it is shorter. The full text also stays in strPcERRMES after the box is closed.
            strPcERRMES = "QTMEXC10/Fehler beim Lesen tblCaption: " + e.Message + vbLf + "Reason: " + Right(e.StackTrace, 50) + vbLf + "Source: " + e.Source
            MessageBox.Show(strPcERRMES, "Bitte Fehler notieren!")
            Return False
        End Try
    End Function
#Region "tBL "

    ' #################################################### tblBundesland ####################################################
    ''' <summary>
    ''' Loads the whole regional-state table through MessageConnection. The command, adapter and
    ''' table objects must already exist; setting properties on Nothing throws, which ends in the
    ''' error box and False. Fill opens and closes the connection by itself when it is closed.
    ''' </summary>
    Public Function tBL_OPEN() As Boolean
        Try
            With BundeslandCommand
                .Connection = MessageConnection
                ' With TableDirect, the command text is a table name rather than a SELECT
                ' statement, so the whole table is read.
                .CommandText = "tblBundesland"
                .CommandType = CommandType.TableDirect
            End With
            With BundeslandAdapter
                .SelectCommand = BundeslandCommand
            End With
            BundeslandAdapter.Fill(BundeslandTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBundesland_OPEN: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Releases the three tblBundesland objects in the order command, adapter, table, and empties
    ''' the table before disposing it. The fields are not set to Nothing, so afterwards they still
    ''' refer to the disposed objects.
    ''' </summary>
    Public Function tBL_CLOSE() As Boolean
        Try
            BundeslandCommand.Dispose()
            BundeslandAdapter.Dispose()
            BundeslandTable.Clear()
            BundeslandTable.Dispose()
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBundesland_CLOSE: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region
#Region "tBS "

    ' #################################################### tblBuchungsschlüssel ####################################################
    ''' <summary>
    ''' Reloads the booking codes. Clearing the table first means each call leaves only the rows
    ''' currently in the database, with nothing kept from an earlier load.
    ''' </summary>
    Public Function tBS_OPEN() As Boolean
        Try
            BookingCodeTable.Clear()
            With BookingCodeCommand
                .Connection = FileConnection
                .CommandText = "tblBuchungsschlüssel"
                .CommandType = CommandType.TableDirect
            End With
            With BookingCodeAdapter
                .SelectCommand = BookingCodeCommand
            End With
            ' AddWithKey copies the database primary key into the DataTable, so later Rows.Find
            ' lookups and key-based merges work.
            BookingCodeAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            BookingCodeAdapter.Fill(BookingCodeTable)

            Return True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungsschlüssel_OPEN: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region
#Region "tBUK "

    ' #################################################### tblBuchungenKopfdaten ####################################################
    ''' <summary>
    ''' Row found by the latest tBUK_FIND. It belongs to BookingCalendarTable, so edits made to it
    ''' are saved by tBUK_UPDATE.
    ''' </summary>
    Public BookingCalendarRow As DataRow
    Public tBUKMANR As String
    Public tBUKSTORT As String
    ''' <summary>
    ''' Date of the found header as a number, or 0 when BKDATUM is null.
    ''' </summary>
    Public tBUKDATUM As Long
    ''' <summary>
    ''' Fourth search value for tBUK_FIND, which the caller sets. BookingCalendarPersonNumber holds
    ''' the value read back from the found row.
    ''' </summary>
    Public PersonNumber As String
    Public BookingCalendarPersonNumber As String
    ''' <summary>
    ''' Acts as the found flag of tBUK_FIND: it is 0 when no header matches, and otherwise holds the
    ''' row's BKLFDNR.
    ''' </summary>
    Public BookingCalendarSequence As Long
    Public tBUKKST As String
    Public tBUKABTL As String
    '#### Buchung Kopfdaten
    Public BookingCalendarShiftNumber As Integer
    ''' <summary>
    ''' The header values below default to 0 when their column is null, so a stored 0 cannot be told
    ''' apart from a missing value.
    ''' </summary>
    Public BookingCalendarWeekday As Integer
    ''' <summary>
    ''' Daily hours from BKTAZ as a Double, or 0.0 when the column is null.
    ''' </summary>
    Public BookingCalendarDailyHours As Double
    Public tBUKKERNANF As Integer
    Public BookingCalendarAccountStart As Integer
    Public tBUKKERNEND As Integer
    Public BookingCalendarAccountEnd As Integer
    Public tBUKSANF As Integer
    Public BookingCalendarTimeStart As Integer
    Public tBUKSEND As Integer
    Public tBUKZEND As Integer
    Public tBUKKARANF As Integer
    Public BookingCalendarCardTimeStart As Integer
    Public tBUKKAREND As Integer
    Public tBUKZKAREND As Integer
    Public BookingCalendarPeriod1Type As Integer
    Public BookingCalendarPeriod1Start As Integer
    Public tBUKP1END As Integer
    Public BookingCalendarPeriod1Total As Integer
    Public BookingCalendarPeriod2Type As Integer
    Public BookingCalendarPeriod2Start As Integer
    Public tBUKP2END As Integer
    Public BookingCalendarPeriod2Total As Integer
    Public BookingCalendarPeriod3Type As Integer
    Public BookingCalendarPeriod3Start As Integer
    Public tBUKP3END As Integer
    Public BookingCalendarPeriod3Total As Integer

    ''' <summary>
    ''' Loads the header table through FileConnection. Unlike tBS_OPEN, it does not clear the table
    ''' first. Because AddWithKey gives the table a primary key, a repeated Fill updates rows with
    ''' the same key instead of duplicating them, though rows already deleted from the database
    ''' remain in the table.
    ''' </summary>
    Public Function tBUK_OPEN() As Boolean
        Try
            With BookingCalendarCommand
                .Connection = FileConnection
                .CommandText = "tblBuchungenKopfdaten"
                .CommandType = CommandType.TableDirect
            End With
            With BookingCalendarAdapter
                .SelectCommand = BookingCalendarCommand
            End With
            BookingCalendarAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            BookingCalendarAdapter.Fill(BookingCalendarTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_OPEN: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds the header for the key values strPcMANR, strPcSTORT, lngPcDATUM and PersonNumber,
    ''' which must all be set before the call. On a hit it copies every column into the public
    ''' fields, turning nulls into 0 or empty strings. On a miss it only sets
    ''' BookingCalendarSequence to 0 and leaves the other fields as they were. Both outcomes return
    ''' True, so False always means an exception was caught and shown.
    ''' </summary>
    Public Function tBUK_FIND() As Boolean
        Try                                                              ' Buchungen_FIND 
            ' The order of the key values decides which column each is compared against, so it
            ' must match the order of the table's key columns.
            BookingCalendarRow = BookingCalendarTable.Rows.Find(New Object() {strPcMANR, strPcSTORT, lngPcDATUM, PersonNumber})
            If Not BookingCalendarRow Is Nothing Then
                tBUKMANR = BookingCalendarRow("BKMANR")                  '  x Mandant
                tBUKSTORT = BookingCalendarRow("BKSTORT")                '  x Store
                If BookingCalendarRow("BKDATUM") Is System.DBNull.Value Then
                    tBUKDATUM = 0
                Else
                    ' CInt converts the stored value, which is then widened to Long. A value
                    ' outside the Integer range throws OverflowException, which the handler
                    ' reports.
                    tBUKDATUM = CInt(BookingCalendarRow("BKDATUM"))             '  x Datum
                End If
                BookingCalendarPersonNumber = BookingCalendarRow("BKPNNR")                  '  x Personal-Nummer
                BookingCalendarSequence = CInt(BookingCalendarRow("BKLFDNR"))                '  x laufende Nummer
                'Kopfdaten
                If Not BookingCalendarRow("BKKST") Is System.DBNull.Value Then
                    tBUKKST = BookingCalendarRow("BKKST")                   '  Kostenstelle
                Else
                    tBUKKST = ""
                End If
                ' BKABTL is read without a DBNull check. A null there throws on the conversion to
                ' String, so tBUK_FIND returns False with the fields above already updated.
                tBUKABTL = BookingCalendarRow("BKABTL")
                If BookingCalendarRow("BKSNR") Is System.DBNull.Value Then
                    BookingCalendarShiftNumber = 0
                Else
                    BookingCalendarShiftNumber = BookingCalendarRow("BKSNR")
                End If
                If BookingCalendarRow("BKZTAG") Is System.DBNull.Value Then
                    BookingCalendarWeekday = 0
                Else
                    BookingCalendarWeekday = BookingCalendarRow("BKZTAG")
                End If
                If BookingCalendarRow("BKTAZ") Is System.DBNull.Value Then
                    BookingCalendarDailyHours = 0.0
                Else
                    BookingCalendarDailyHours = BookingCalendarRow("BKTAZ")
                End If

                If BookingCalendarRow("BKKERNANF") Is System.DBNull.Value Then
                    tBUKKERNANF = 0
                Else
                    tBUKKERNANF = BookingCalendarRow("BKKERNANF")
                End If
                If BookingCalendarRow("BKZAANF") Is System.DBNull.Value Then
                    BookingCalendarAccountStart = 0
                Else
                    BookingCalendarAccountStart = BookingCalendarRow("BKZAANF")
                End If
                If BookingCalendarRow("BKKERNEND") Is System.DBNull.Value Then
                    tBUKKERNEND = 0
                Else
                    tBUKKERNEND = BookingCalendarRow("BKKERNEND")
                End If
                If BookingCalendarRow("BKZAEND") Is System.DBNull.Value Then
                    BookingCalendarAccountEnd = 0
                Else
                    BookingCalendarAccountEnd = BookingCalendarRow("BKZAEND")
                End If

                If BookingCalendarRow("BKSANF") Is System.DBNull.Value Then
                    tBUKSANF = 0
                Else
                    tBUKSANF = BookingCalendarRow("BKSANF")
                End If
                If BookingCalendarRow("BKZANF") Is System.DBNull.Value Then
                    BookingCalendarTimeStart = 0
                Else
                    BookingCalendarTimeStart = BookingCalendarRow("BKZANF")
                End If
                If BookingCalendarRow("BKSEND") Is System.DBNull.Value Then
                    tBUKSEND = 0
                Else
                    tBUKSEND = BookingCalendarRow("BKSEND")
                End If
                If BookingCalendarRow("BKZEND") Is System.DBNull.Value Then
                    tBUKZEND = 0
                Else
                    tBUKZEND = BookingCalendarRow("BKZEND")
                End If

                If BookingCalendarRow("BKKARANF") Is System.DBNull.Value Then
                    tBUKKARANF = 0
                Else
                    tBUKKARANF = BookingCalendarRow("BKKARANF")
                End If
                If BookingCalendarRow("BKZKARANF") Is System.DBNull.Value Then
                    BookingCalendarCardTimeStart = 0
                Else
                    BookingCalendarCardTimeStart = BookingCalendarRow("BKZKARANF")
                End If
                If BookingCalendarRow("BKKAREND") Is System.DBNull.Value Then
                    tBUKKAREND = 0
                Else
                    tBUKKAREND = BookingCalendarRow("BKKAREND")
                End If
                If BookingCalendarRow("BKZKAREND") Is System.DBNull.Value Then
                    tBUKZKAREND = 0
                Else
                    tBUKZKAREND = BookingCalendarRow("BKZKAREND")
                End If

                If BookingCalendarRow("BKP1TYP") Is System.DBNull.Value Then
                    BookingCalendarPeriod1Type = 0
                Else
                    BookingCalendarPeriod1Type = BookingCalendarRow("BKP1TYP")                    ' Pause 1, wenn 30-Min.ohne Pause-Ende ein gebucht die Pausen-Zuteilung an ZA-Konto 
                End If
                If BookingCalendarRow("BKP1ANF") Is System.DBNull.Value Then
                    BookingCalendarPeriod1Start = 0
                Else
                    BookingCalendarPeriod1Start = BookingCalendarRow("BKP1ANF")                    ' Pause 1, wenn im Wechsel oder beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP1END") Is System.DBNull.Value Then
                    tBUKP1END = 0
                Else
                    tBUKP1END = BookingCalendarRow("BKP1END")                    ' Pause 1, wenn beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP1GES") Is System.DBNull.Value Then
                    BookingCalendarPeriod1Total = 0
                Else
                    BookingCalendarPeriod1Total = BookingCalendarRow("BKP1GES")               ' Pause 1-Summe
                End If
                If BookingCalendarRow("BKP2TYP") Is System.DBNull.Value Then
                    BookingCalendarPeriod2Type = 0
                Else
                    BookingCalendarPeriod2Type = BookingCalendarRow("BKP2TYP")                 ' Pause 2, wenn gebucht > dann Pausen-Zuteilung an ZA-Konto 
                End If
                If BookingCalendarRow("BKP2ANF") Is System.DBNull.Value Then
                    BookingCalendarPeriod2Start = 0
                Else
                    BookingCalendarPeriod2Start = BookingCalendarRow("BKP2ANF")                 ' Pause 2, wenn beim Wechsel-Termin oder beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP2END") Is System.DBNull.Value Then
                    tBUKP2END = 0
                Else
                    tBUKP2END = BookingCalendarRow("BKP2END")                   ' Pause 2, wenn beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP2GES") Is System.DBNull.Value Then
                    BookingCalendarPeriod2Total = 0
                Else
                    BookingCalendarPeriod2Total = BookingCalendarRow("BKP2GES")               ' Pause 2-Summe
                End If
                If BookingCalendarRow("BKP3TYP") Is System.DBNull.Value Then
                    BookingCalendarPeriod3Type = 0
                Else
                    BookingCalendarPeriod3Type = BookingCalendarRow("BKP3TYP")                 ' Pause 3, wenn gebucht > dann Pausen-Zuteilung an ZA-Konto 
                End If
                If BookingCalendarRow("BKP3ANF") Is System.DBNull.Value Then
                    BookingCalendarPeriod3Start = 0
                Else
                    BookingCalendarPeriod3Start = BookingCalendarRow("BKP3ANF")                 ' Pause 3, wenn beim Wechsel-Termin oder beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP3END") Is System.DBNull.Value Then
                    tBUKP3END = 0
                Else
                    tBUKP3END = BookingCalendarRow("BKP3END")                   ' Pause 3, wenn beim Export abgezogen wurden
                End If
                If BookingCalendarRow("BKP3GES") Is System.DBNull.Value Then
                    BookingCalendarPeriod3Total = 0
                Else
                    BookingCalendarPeriod3Total = BookingCalendarRow("BKP3GES")               ' Pause 3-Summe
                End If
            Else
                ' No header matches, and the function still returns True, so this 0 is the only
                ' sign of the miss that callers receive.
                BookingCalendarSequence = 0
            End If
            Return True

        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_FIND: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 51) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs whatever query BookingCalendarDetailCommand already holds and replaces the contents of
    ''' BookingCalendarDetailTable with the result.
    ''' </summary>
    Public Function tBUK_OPEN_SQL() As Boolean
        Try
            ' The detail table gets no key from AddWithKey, so without this Clear each Fill would
            ' append its rows after the old ones.
            BookingCalendarDetailTable.Clear()
            With BookingCalendarDetailAdapter
                .SelectCommand = BookingCalendarDetailCommand
            End With
            BookingCalendarDetailAdapter.Fill(BookingCalendarDetailTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_OPEN_SQL: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes the pending changes of BookingCalendarTable back to the database. The new
    ''' OleDbCommandBuilder derives INSERT, UPDATE and DELETE commands from the adapter's select
    ''' command, and UPDATE and DELETE depend on the primary key that tBUK_OPEN loaded. After a
    ''' successful Update, the saved rows are accepted and count as unchanged.
    ''' </summary>
    Public Function tBUK_UPDATE() As Boolean
        Try
            ' The builder is stored in the shared field, so the builder of the most recently
            ' updated adapter stays referenced there until the next update replaces it.
            SharedCommandBuilder = New OleDbCommandBuilder(BookingCalendarAdapter)
            BookingCalendarAdapter.Update(BookingCalendarTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_UPDATE: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases the header objects in the same order as tBL_CLOSE. The detail objects are released
    ''' separately by tBUK_CLOSE_SQL.
    ''' </summary>
    Public Function tBUK_CLOSE() As Boolean
        Try
            BookingCalendarCommand.Dispose()
            BookingCalendarAdapter.Dispose()
            BookingCalendarTable.Clear()
            BookingCalendarTable.Dispose()
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_CLOSE: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Releases the detail query objects. As with the other close methods, the fields still refer
    ''' to the disposed objects afterwards.
    ''' </summary>
    Public Function tBUK_CLOSE_SQL() As Boolean
        Try
            BookingCalendarDetailCommand.Dispose()
            BookingCalendarDetailAdapter.Dispose()
            BookingCalendarDetailTable.Clear()
            BookingCalendarDetailTable.Dispose()
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenKopfdaten_CLOSE_SQL: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region
#Region "tBUP "

    ' #################################################### tblBuchungenPositionen ####################################################

    ''' <summary>
    ''' Loads tblBuchungenPositionen through FileConnection along with its primary key. As in
    ''' tBUK_OPEN, the table is not cleared, so a repeated call merges rows by key.
    ''' </summary>
    Public Function tBUP_OPEN() As Boolean
        Try
            With BookingItemCommand
                .Connection = FileConnection
                .CommandText = "tblBuchungenPositionen"
                .CommandType = CommandType.TableDirect
            End With
            With BookingItemAdapter
                .SelectCommand = BookingItemCommand
            End With
            BookingItemAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            BookingItemAdapter.Fill(BookingItemTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenPositionen_OPEN: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the prepared item query. The table is cleared first so that it holds only the rows of
    ''' this query.
    ''' </summary>
    Public Function tBUP_OPEN_SQL() As Boolean
        Try
            BookingItemSqlTable.Clear()
            With BookingItemSqlAdapter
                .SelectCommand = BookingItemSqlCommand
            End With
            BookingItemSqlAdapter.Fill(BookingItemSqlTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenPositionen_OPEN_SQL: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Saves added, changed and deleted item rows through a newly built command builder. If a row
    ''' fails, for example on a key conflict, the method shows the error and returns False. Rows
    ''' already written before the failure stay written, because no transaction is used.
    ''' </summary>
    Public Function tBUP_UPDATE() As Boolean
        Try
            SharedCommandBuilder = New OleDbCommandBuilder(BookingItemAdapter)
            BookingItemAdapter.Update(BookingItemTable)
            Return True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Error tblBuchungenPositionen_UPDATE: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 50) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs the statement in strPcSQL, which returns no rows, through ExecuteCommand on
    ''' FileConnection. The connection is opened here because ExecuteNonQuery, unlike Fill, does not
    ''' open it by itself. It must therefore be closed when the call starts; otherwise Open throws
    ''' and the outer handler returns False. A failing statement closes it again and returns False.
    ''' </summary>
    Public Function tFIL_EXECUTE() As Boolean
        Try
            ExecuteCommand.Connection = FileConnection
            ExecuteCommand.Connection.Open()
            Try
                ExecuteCommand.CommandText = strPcSQL
                ExecuteCommand.ExecuteNonQuery()
                ExecuteCommand.Connection.Close()
            Catch ex As Exception
                ExecuteCommand.Connection.Close()
                strPcERRMES = "QTMEXC10/Error EXECUTE QTMFIL10: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 51) + vbLf + "Source: " + ex.Source
                MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return True
        Catch ex As Exception
            ' Reached when binding or opening the connection fails, for instance when the database
            ' file behind FileConnection cannot be opened.
            strPcERRMES = "QTMEXC10/Error EXECUTE QTMFIL10: " + ex.Message + vbLf + "Reason: " + Right(ex.StackTrace, 51) + vbLf + "Source: " + ex.Source
            MessageBox.Show(strPcERRMES, "QT EXCHANGE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


End Class
