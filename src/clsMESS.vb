Imports System.Data
Imports System.Data.OleDb

''' <summary>
''' Holds the state of one message dialog and wraps four side tasks, each of which returns True on
''' success. showMesForm calls cDB.tMES_OPEN and then looks up the message by object, number and
''' type; it shows frmMESSAGE modally only when cDB.tMESFIND finds one. sendERRMAIL sends the given
''' text as a notice mail to support using the SMTP server, credentials and SSL flag that
''' cDB.tPA_OPEN reads. funPROTOKOLL sets strPcSQLPROT to the protocol table before calling t42_OPEN,
''' then adds a row with date, time, object, user, text, error and result, and saves it. funPROTEXP
''' replaces umlauts and ß with ASCII pairs and appends the line to PROTOKOLL.TXT beside the database.
''' </summary>
Public Class clsMESS
    'Attribute for connection
    Public Shared MessageConnection As New OleDbConnection
    Private strMESPATH, strABC, strCONPWD, strCONMES As String

    'Public Attribute for process
    Public strHED, strMES, strZUS As String
    Public bolYES, NoSelected, bolCAN As Boolean
    Public OkSelected, ExtraYes, ExtraNo, ExtraCancel, ExtraOk As Boolean

    'Attribute for master update command
    Public Shared colMESARR(3) As DataColumn
    Public Shared MessageCommand As New OleDbCommand, MessageAdapter As New OleDbDataAdapter, MessageTable As New DataTable
    Public Shared ResultRow As DataRow
    Public Shared t01OBJ, MessageNumber, MessageType, MessageHeading, MessageBody As String
    Public Shared t01YES, ResultNo, t01CAN, ResultOk, ResultExtraYes, ResultExtraNo, ResultExtraCancel, ResultExtraOk As Boolean
    Public Shared t01SEC As Integer

    Public Function showMesForm(lngOBJ As Long, intNR As Integer, strTYP As String) As Boolean
        showMesForm = False
        'Da es sich um ein modales Fenster handeln soll, inkl. MES-Dialog verlassen des Protokoll-Dialogs
        cDB.tMES_OPEN()
        If cDB.tMESFIND(lngOBJ, intNR, strTYP) Then
            My.Forms.frmMESSAGE.ShowDialog()
            showMesForm = True
        End If
    End Function

    Public Function sendERRMAIL(strMAILBODY As String) As Boolean

        Application.DoEvents()
        Try
            cDB.tPA_OPEN()
            Using msg As New System.Net.Mail.SmtpClient(cDB.ParameterSmtpServer)
            msg.Credentials = New System.Net.NetworkCredential(cDB.ParameterSmtpUser, cDB.ParameterSmtpPassword)
            If cDB.ParameterSmtpSsl = True Then
                msg.EnableSsl = True
            Else
                msg.EnableSsl = False
            End If
            msg.Send(cDB.ParameterSmtpUser, "info@vendor.example", "HINWEIS QUISY NT KUNDE !", strMAILBODY)
            End Using
            sendERRMAIL = True
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Fehler beim Versenden Hinweis-Email: " & ex.Message & " / Ort: " & ex.StackTrace
            MessageBox.Show(strPcERRMES)
            sendERRMAIL = False
        End Try

    End Function

    Public Function funPROTOKOLL(strFPTEXT As String) As Boolean
        Try
            funPROTOKOLL = False
            strPcSQLPROT = "tblPROTOKOLL"
            If cDB.t42_OPEN() Then
                cDB.ProtocolRow = cDB.ProtocolTable.NewRow()
                cDB.ProtocolRow("PRDAT") = Format(Now, "yyyyMMdd")
                cDB.ProtocolRow("PRZEIT") = Format(Now, "HHmmss")
                cDB.ProtocolRow("PROBJ") = CStr(lngPcOBJNR)
                cDB.ProtocolRow("PRUSER") = strPcUSER
                cDB.ProtocolRow("PRTEXT") = strFPTEXT
                cDB.ProtocolRow("PRERR") = Left(strBUG, 20)
                cDB.ProtocolRow("PRRSLT") = CStr(intRESP)
                cDB.ProtocolTable.Rows.Add(cDB.ProtocolRow)
                If cDB.t42_UPDATE() Then funPROTOKOLL = True
            End If
        Catch ex As Exception
            strPcERRMES = "QTMEXC10/Fehler beim Erstellen Protokoll: " & ex.Message & " / Ort: " & ex.StackTrace
            MessageBox.Show(strPcERRMES)
            funPROTOKOLL = False
        End Try
    End Function

    Public Function funPROTEXP(strPROT As String) As Boolean
        Dim strEXPATH As String = IO.Path.Combine(IO.Path.GetDirectoryName(strPcBASEPATH), "PROTOKOLL.TXT")
        funPROTEXP = False
        strPROT = Replace(strPROT, "ü", "ue")
        strPROT = Replace(strPROT, "ä", "ae")
        strPROT = Replace(strPROT, "ö", "oe")
        strPROT = Replace(strPROT, "Ü", "Ue")
        strPROT = Replace(strPROT, "Ä", "Ae")
        strPROT = Replace(strPROT, "Ö", "Oe")
        strPROT = Replace(strPROT, "ß", "ss")

        strPROT += Environment.NewLine

        If Not IO.File.Exists(strEXPATH) Then
            IO.File.WriteAllText(strEXPATH, strPROT)
        Else
            IO.File.AppendAllText(strEXPATH, strPROT)
        End If
        funPROTEXP = True
    End Function

End Class
