Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.Management
Imports System.IO

Partial Public Class Database

    ''' <summary>
    ''' Formats and parses clock-time values for display and adds columns to the program's Access
    ''' databases when they are missing. The time helpers come in pairs: tZT_KONVLD and
    ''' ParseDecimalTime convert between a decimal number and a colon string, and FormatIntTime and
    ''' ParseIntTime convert between an HHMM integer and a colon string. funCREFLD rebuilds all four
    ''' connection strings on every call and then looks up the column in the schema. It runs ALTER
    ''' TABLE only if the column is absent.
    ''' </summary>
    Public Shared strCONFIL As String
    Public Shared strCONLOC As String
    Public Shared strCONMES As String
    Public Shared strCONTMP As String

    ''' <summary>
    ''' Scratch buffer shared by the time formatters, so each call overwrites the last one's
    ''' intermediate text.
    ''' </summary>
    Private strZTWERT As String

#Region "Allgemeine Funktionen"

    ''' <summary>
    ''' Relies on a comma decimal separator, as in German culture: 8.3 becomes "08,30" and then
    ''' "08:30", and 0 becomes "00,00" and is returned as an empty string so that blank cells show
    ''' nothing.
    ''' </summary>
    Public Function tZT_KONVLD(dblWERT As Double) As String
        strZTWERT = Format(dblWERT, "00.00")
        If strZTWERT = "00,00" Then
            Return ""
        Else
            Return Replace(strZTWERT, ",", ":")
        End If
    End Function

    ''' <summary>
    ''' Treats the integer as HHMM: 830 becomes "0830", then "08:30", then " 8:30" with the leading
    ''' zero swapped for a space so the column stays right-aligned; 0 ends as " 0:00" and returns an
    ''' empty string.
    ''' </summary>
    Public Function FormatIntTime(intWERT As Integer) As String
        strZTWERT = Format(intWERT, "0000")
        strZTWERT = Left(strZTWERT, 2) & ":" & Right(strZTWERT, 2)
        If Left(strZTWERT, 1) = "0" Then strZTWERT = " " & Mid(strZTWERT, 2, 4)
        If strZTWERT = " 0:00" Then
            Return ""
        Else
            Return strZTWERT
        End If
    End Function

    ''' <summary>
    ''' Inverse of tZT_KONVLD: " 8:30" becomes "08,30" and then 8.3 under a comma culture; an empty
    ''' string makes CDbl throw an InvalidCastException.
    ''' </summary>
    Public Function ParseDecimalTime(strWERT As String) As Double
        strWERT = Replace(strWERT, ":", ",")
        strWERT = Replace(strWERT, " ", "0")
        Return CDbl(strWERT)
    End Function

    ''' <summary>
    ''' Inverse of FormatIntTime: " 8:30" becomes "0830" and then 830; an empty string makes
    ''' CDbl-style conversion through CInt throw.
    ''' </summary>
    Public Function ParseIntTime(strWERT As String) As Integer
        strWERT = Replace(strWERT, ":", "")
        strWERT = Replace(strWERT, " ", "0")
        Return CInt(strWERT)
    End Function

#End Region

    ''' <summary>
    ''' intDB picks the database (1 file database at strPcBASEPATH, 2 QTMLOC10 in the program path,
    ''' 3 QTMTMP); intTYP 1 to 6 picks the Access type, with intLEN used only for TEXT. Returns True
    ''' only when a column was actually added; an existing column, another intDB or a failed ALTER
    ''' all return False.
    ''' </summary>
    Public Function funCREFLD(intDB As Integer, strTABELLE As String, strFELD As String, intTYP As Integer, intLEN As Integer) As Boolean
        funCREFLD = False
        Dim strSQL As String
        Dim bolEXIST As Boolean = False
        ' All connection objects must already exist and be closed, since only their
        ' ConnectionString is assigned here; the password is the part of strLCKEY211 from its
        ' fifteenth character onward.
        strCONFIL = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strPcBASEPATH
        strCONFIL += ("; Jet OLEDB:Database Password=" & Mid(strLCKEY211, 15, Len(strLCKEY211) - 14))
        strCONLOC = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.Combine(strPcPROGPATH, "QTMLOC10.accdb")
        strCONLOC += ("; Jet OLEDB:Database Password=" & Mid(strLCKEY211, 15, Len(strLCKEY211) - 14))
        ' The message and temp database strings are derived from the local one by swapping the
        ' file name prefix, so all three share path and password.
        strCONMES = Replace(strCONLOC, "QTMLOC", "QTMMES")
        strCONTMP = Replace(strCONLOC, "QTMLOC", "QTMTMP")
        FileConnection.ConnectionString = strCONFIL
        LocalConnection.ConnectionString = strCONLOC
        conTMP.ConnectionString = strCONTMP
        MessageConnection.ConnectionString = strCONMES
        Select Case intDB
            Case 1
                FileConnection.Open()
                Dim tblSCHFIL As DataTable = FileConnection.GetSchema("Columns")
                ' A match needs both table and column name equal in the same schema row; any other
                ' intDB skips this scan and leaves bolEXIST False.
                For Each R As DataRow In tblSCHFIL.Rows
                    If CStr(R("TABLE_NAME")) = strTABELLE Then
                        If CStr(R("COLUMN_NAME")) = strFELD Then
                            bolEXIST = True
                        End If
                    End If
                Next
                FileConnection.Close()
            Case 2
                LocalConnection.Open()
                Dim tblSCHFIL As DataTable = LocalConnection.GetSchema("Columns")
                For Each R As DataRow In tblSCHFIL.Rows
                    If CStr(R("TABLE_NAME")) = strTABELLE Then
                        If CStr(R("COLUMN_NAME")) = strFELD Then
                            bolEXIST = True
                        End If
                    End If
                Next
                LocalConnection.Close()
            Case 3
                conTMP.Open()
                Dim tblSCHFIL As DataTable = conTMP.GetSchema("Columns")
                For Each R As DataRow In tblSCHFIL.Rows
                    If CStr(R("TABLE_NAME")) = strTABELLE Then
                        If CStr(R("COLUMN_NAME")) = strFELD Then
                            bolEXIST = True
                        End If
                    End If
                Next
                conTMP.Close()
        End Select
        If bolEXIST = False Then
            ' Closing brackets are stripped from the names so they cannot end the bracketed
            ' identifier early.
            strSQL = "ALTER TABLE [" & Replace(strTABELLE, "]", "") & "] ADD COLUMN [" & Replace(strFELD, "]", "") & "]"
            ' An intTYP outside 1 to 6 appends no type, leaving the ALTER statement without one.
            Select Case intTYP
                Case 1
                    strSQL += (" TEXT(" & intLEN & ")")
                Case 2
                    strSQL += " SHORT"
                Case 3
                    strSQL += " LONG"
                Case 4
                    strSQL += " DOUBLE"
                Case 5
                    strSQL += " DATETIME"
                Case 6
                    strSQL += " BIT"
            End Select
            Using cmALT As New OleDbCommand
                ' Opening the connection happens outside the Try, so an open failure propagates to
                ' the caller instead of showing a message box.
                Select Case intDB
                    Case 1
                        cmALT.Connection = FileConnection
                        cmALT.Connection.Open()
                        cmALT.CommandText = strSQL
                        Try
                            cmALT.ExecuteNonQuery()
                            cmALT.Connection.Close()
                            funCREFLD = True
                        Catch ex As Exception
                            cmALT.Connection.Close()
                            ' Only the file-database branch also keeps the error text in
                            ' strPcERRTXT for later use.
                            strPcERRTXT = "Fehler beim Erweitern Tabelle " & strTABELLE & " " & vbNewLine & ex.Message
                            MessageBox.Show(strPcERRTXT)
                        End Try
                    Case 2
                        cmALT.Connection = LocalConnection
                        cmALT.Connection.Open()
                        cmALT.CommandText = strSQL
                        Try
                            cmALT.ExecuteNonQuery()
                            cmALT.Connection.Close()
                            funCREFLD = True
                        Catch ex As Exception
                            cmALT.Connection.Close()
                            MsgBox("Fehler beim Erweitern Tabelle " & strTABELLE & " " & vbNewLine & ex.Message)
                        End Try
                    Case 3
                        cmALT.Connection = conTMP
                        cmALT.Connection.Open()
                        cmALT.CommandText = strSQL
                        Try
                            cmALT.ExecuteNonQuery()
                            cmALT.Connection.Close()
                            funCREFLD = True
                        Catch ex As Exception
                            cmALT.Connection.Close()
                            MsgBox("Fehler beim Erweitern Tabelle " & strTABELLE & " " & vbNewLine & ex.Message)
                        End Try
                End Select
            End Using
        End If
    End Function

End Class
