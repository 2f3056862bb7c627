' STAND-IN (Platzhalter) für sevSoft.FTPClient, den FTP-Baustein des Programms.
' Der echte Baustein ist hier nicht zu haben; diese Klasse überträgt wirklich, über
' System.Net.FtpWebRequest. Ein Fehler gibt False zurück und setzt ErrorMessage.
Imports System.IO
Imports System.Net

Namespace Global.sevSoft

    Public Class FTPClient
        Implements IDisposable

        Public Enum TransferMode
            Binary
        End Enum

        Public Class FTPItem
            Public Property Filename As String
        End Class

        Public Class FTPDirectory
            Private lstITEMS As New List(Of FTPItem)

            Friend Sub New(lstNAMEN As IEnumerable(Of String))
                For Each strNAME As String In lstNAMEN
                    lstITEMS.Add(New FTPItem With {.Filename = strNAME})
                Next
            End Sub

            Public Function GetFiles() As List(Of FTPItem)
                Return lstITEMS
            End Function
        End Class

        Private strHOST, strUSER, strPWD As String

        Public Property ErrorMessage As String = ""

        Public Sub New(strFTPHOST As String, strFTPUSER As String, strFTPPWD As String)
            strHOST = strFTPHOST
            strUSER = strFTPUSER
            strPWD = strFTPPWD
        End Sub

        Private Function funREQUEST(strPFAD As String, strMETHODE As String) As FtpWebRequest
            Dim req As FtpWebRequest = CType(WebRequest.Create("ftp://" & strHOST & "/" & strPFAD.TrimStart("/"c)), FtpWebRequest)
            req.Method = strMETHODE
            req.Credentials = New NetworkCredential(strUSER, strPWD)
            req.UseBinary = True
            req.UsePassive = True
            req.KeepAlive = False
            Return req
        End Function

        ' Führt eine Anfrage aus; ein Fehler setzt ErrorMessage und gibt False zurück
        Private Function funAUSFUEHREN(strPFAD As String, strMETHODE As String, Optional strHOCHDATEI As String = Nothing, Optional stmRUNTER As Stream = Nothing) As Boolean
            ErrorMessage = ""
            Try
                Dim req As FtpWebRequest = funREQUEST(strPFAD, strMETHODE)
                If strHOCHDATEI IsNot Nothing Then
                    Using stmHOCH As FileStream = File.OpenRead(strHOCHDATEI), stmZIEL As Stream = req.GetRequestStream()
                        stmHOCH.CopyTo(stmZIEL)
                    End Using
                End If
                Using resp As FtpWebResponse = CType(req.GetResponse(), FtpWebResponse)
                    If stmRUNTER IsNot Nothing Then resp.GetResponseStream().CopyTo(stmRUNTER)
                End Using
                Return True
            Catch ex As Exception
                ErrorMessage = ex.Message
                Return False
            End Try
        End Function

        Public Function DirectoryInfo(strPFAD As String) As FTPDirectory
            Using stmLISTE As New MemoryStream
                funAUSFUEHREN(strPFAD.TrimEnd("/"c) & "/", WebRequestMethods.Ftp.ListDirectory, stmRUNTER:=stmLISTE)
                Dim strNAMEN() As String = Text.Encoding.UTF8.GetString(stmLISTE.ToArray).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Return New FTPDirectory(strNAMEN.Select(Function(s) s.Substring(s.LastIndexOf("/"c) + 1)))
            End Using
        End Function

        Public Function FileDownload(strREMOTE As String, strLOKAL As String, intMODUS As TransferMode) As Boolean
            Using stmLOKAL As New MemoryStream
                If Not funAUSFUEHREN(strREMOTE, WebRequestMethods.Ftp.DownloadFile, stmRUNTER:=stmLOKAL) Then Return False
                File.WriteAllBytes(strLOKAL, stmLOKAL.ToArray)
                Return True
            End Using
        End Function

        Public Function FileUpload(strLOKAL As String, strREMOTE As String) As Boolean
            Return funAUSFUEHREN(strREMOTE, WebRequestMethods.Ftp.UploadFile, strHOCHDATEI:=strLOKAL)
        End Function

        Public Function FileDelete(strREMOTE As String) As Boolean
            Return funAUSFUEHREN(strREMOTE, WebRequestMethods.Ftp.DeleteFile)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
