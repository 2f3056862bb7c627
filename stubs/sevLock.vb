' STAND-IN (Platzhalter) für sevSoft.sevLock, den Leser der Kopierschutz-Schlüsseldatei.
' Der echte Baustein ist hier nicht zu haben. Die Lizenz bleibt in Kraft: ReadKeyFile lehnt
' jede Schlüsseldatei ab, es werden keine Lizenzdaten geliefert.
Namespace Global.sevSoft

    Public Class sevLock

        Public Enum sevLockUserMode
            sevLockUsermModeReadWriteShared
        End Enum

        Private strLOCKKEY As String
        Private strUSERDATA(9) As String

        Public Property UserMode As sevLockUserMode
        Public Property AppId As String

        Public Sub New(strKEY As String)
            strLOCKKEY = strKEY
        End Sub

        ' Ohne echten Kopierschutz-Leser wird keine Schlüsseldatei angenommen
        Public Function ReadKeyFile(strPFAD As String, bolEXKLUSIV As Boolean) As Boolean
            Return False
        End Function

        Public ReadOnly Property UserData(intNR As Integer) As String
            Get
                Return strUSERDATA(intNR)
            End Get
        End Property

    End Class

End Namespace
