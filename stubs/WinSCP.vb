' STAND-IN (Platzhalter) für die WinSCP-.NET-Assembly, die WinSCP.exe (ein Windows-Programm)
' steuert. Diese Klassen übertragen wirklich, über SSH.NET (SFTP); ExecutablePath wird nicht
' gebraucht. Nur die Teile, die das Programm aufruft.
Imports System.IO
Imports Renci.SshNet

Namespace Global.WinSCP

    Public Enum Protocol
        Sftp
    End Enum

    Public Enum TransferMode
        Binary
    End Enum

    Public Enum OverwriteMode
        Overwrite
    End Enum

    Public Class SessionOptions
        Public Property Protocol As Protocol
        Public Property HostName As String
        Public Property UserName As String
        Public Property Password As String
        Public Property SshHostKeyFingerprint As String = ""
    End Class

    Public Class TransferOptions
        Public Property TransferMode As TransferMode
        Public Property OverwriteMode As OverwriteMode
    End Class

    Public Class TransferOperationResult
        Friend lstFEHLER As New List(Of Exception)

        ' Wirft den ersten Fehler der Übertragung
        Public Sub Check()
            If lstFEHLER.Count > 0 Then Throw New IOException(lstFEHLER(0).Message, lstFEHLER(0))
        End Sub
    End Class

    Public Class Session
        Implements IDisposable

        Private sftp As SftpClient

        Public Property ExecutablePath As String

        Public Sub Open(opt As SessionOptions)
            sftp = New SftpClient(opt.HostName, opt.UserName, opt.Password)
            ' Fingerabdruck wie bei WinSCP: "Typ Bits SHA256" oder "SHA256:..."; ohne ihn wird kein Schlüssel angenommen
            Dim strFPT As String = opt.SshHostKeyFingerprint.Split(" "c).Last.Replace("SHA256:", "").TrimEnd("="c)
            AddHandler sftp.HostKeyReceived, Sub(s, e) e.CanTrust = (e.FingerPrintSHA256.TrimEnd("="c) = strFPT)
            sftp.Connect()
        End Sub

        Public Function FileExists(strPFAD As String) As Boolean
            Return sftp.Exists(strPFAD)
        End Function

        ' Lokale Datei oder lokaler Ordner: ein Ordner wird mit seinem Inhalt in den Zielordner übertragen
        Public Function PutFiles(strLOKAL As String, strREMOTE As String, Optional bolLOESCHEN As Boolean = False, Optional opt As TransferOptions = Nothing) As TransferOperationResult
            Dim res As New TransferOperationResult
            Dim lstDATEIEN As New List(Of String())
            If Directory.Exists(strLOKAL) Then
                For Each strDATEI As String In Directory.GetFiles(strLOKAL)
                    lstDATEIEN.Add({strDATEI, strREMOTE.TrimEnd("/"c) & "/" & Path.GetFileName(strDATEI)})
                Next
            Else
                lstDATEIEN.Add({strLOKAL, strREMOTE})
            End If
            subUEBERTRAGEN(res, lstDATEIEN, Sub(strPAAR)
                                                 Using stm As FileStream = File.OpenRead(strPAAR(0))
                                                     sftp.UploadFile(stm, strPAAR(1), True)
                                                 End Using
                                                 If bolLOESCHEN Then File.Delete(strPAAR(0))
                                             End Sub)
            Return res
        End Function

        ' Entfernte Datei oder entfernter Ordner: ein Ordner wird mit seinem Inhalt in den lokalen Ordner geholt
        Public Function GetFiles(strREMOTE As String, strLOKAL As String, Optional bolLOESCHEN As Boolean = False, Optional opt As TransferOptions = Nothing) As TransferOperationResult
            Dim res As New TransferOperationResult
            Dim lstDATEIEN As New List(Of String())
            Try
                If sftp.GetAttributes(strREMOTE).IsDirectory Then
                    Directory.CreateDirectory(strLOKAL)
                    For Each f In sftp.ListDirectory(strREMOTE)
                        If f.IsRegularFile Then lstDATEIEN.Add({f.FullName, Path.Combine(strLOKAL, f.Name)})
                    Next
                Else
                    lstDATEIEN.Add({strREMOTE, strLOKAL})
                End If
            Catch ex As Exception
                res.lstFEHLER.Add(ex)
            End Try
            subUEBERTRAGEN(res, lstDATEIEN, Sub(strPAAR)
                                                 Using stm As FileStream = File.Create(strPAAR(1))
                                                     sftp.DownloadFile(strPAAR(0), stm)
                                                 End Using
                                                 If bolLOESCHEN Then sftp.DeleteFile(strPAAR(0))
                                             End Sub)
            Return res
        End Function

        ' Überträgt jedes Paar (Quelle, Ziel); ein Fehler wird gesammelt, die übrigen Dateien laufen weiter
        Private Sub subUEBERTRAGEN(res As TransferOperationResult, lstDATEIEN As List(Of String()), subDATEI As Action(Of String()))
            For Each strPAAR() As String In lstDATEIEN
                Try
                    subDATEI(strPAAR)
                Catch ex As Exception
                    res.lstFEHLER.Add(ex)
                End Try
            Next
        End Sub

        ' Wie bei WinSCP: eine fehlende Datei ist kein Fehler
        Public Sub RemoveFiles(strPFAD As String)
            If sftp.Exists(strPFAD) Then sftp.DeleteFile(strPFAD)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If sftp IsNot Nothing Then sftp.Dispose()
            sftp = Nothing
        End Sub

    End Class

End Namespace
