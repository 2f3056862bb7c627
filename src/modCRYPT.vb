''' <summary>
''' Turns text into two-digit positions within strABC and back again. funENCRYP writes the 1-based
''' index of every matching strABC character for each input character, so characters not found in
''' strABC vanish. funDECRYP reads the digits in pairs and maps each pair back to its character.
''' </summary>
Module modCRYPT

    '--- Verschlüsseln
    Public Function funENCRYP(strTXT As String) As String
        Dim I1 As Integer
        Dim I2 As Integer
        Dim strNUM As String = ""

        '---
        For I1 = 1 To Len(strTXT)
            For I2 = 1 To Len(strABC)
                If Mid(strTXT, I1, 1) = Mid(strABC, I2, 1) Then
                    strNUM = strNUM & Format(I2, "00")
                End If
            Next I2
        Next I1

        '---
        Return strNUM

    End Function

    '--- Entschlüsseln
    Function funDECRYP(strTXT As String) As String
        Dim I1 As Integer = 1
        Dim I2 As Integer
        Dim intNUM As Integer
        Dim strTEXT As String = ""

        '---
        While I1 <= Len(strTXT)
            ' A pair such as "07" gives 7, and the character at position 7 of strABC is appended.
            ' A number outside 1 to Len(strABC) adds nothing.
            intNUM = CInt(Mid(strTXT, I1, 2))
            For I2 = 1 To Len(strABC)
                If I2 = intNUM Then
                    strTEXT = strTEXT & Mid(strABC, I2, 1)
                End If
            Next I2
            I1 += 2
        End While

        '---
        Return strTEXT

    End Function

End Module
