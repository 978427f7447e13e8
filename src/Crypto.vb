''' <summary>
''' Reversibly scrambles text with a password. EncryptText adds the character codes of the
''' uppercased password to the text's codes, cycling through the password, and DecryptText subtracts
''' them again. Each result is masked to the range 0 to 255, and an empty password leaves the text
''' unchanged.
''' </summary>
Module Crypto


    Function EncryptText(ByVal strText As String, ByVal strPwd As String) As Object
        Dim i As Integer
        Dim c As Integer
        Dim strBuff As String

        strPwd = UCase(strPwd)
        If Len(strPwd) Then
            For i = 1 To Len(strText)
                c = Asc(Mid$(strText, i, 1))
                ' The key position is (i Mod length) + 1, so with a 3-letter password, text
                ' character 1 uses key letter 2 and text character 3 uses key letter 1.
                c = c + Asc(Mid$(strPwd, (i Mod Len(strPwd)) + 1, 1))
                strBuff = strBuff & Chr(c And &HFF)
            Next
            EncryptText = strBuff
        Else
            EncryptText = strText
        End If

    End Function

    Function DecryptText(ByVal strText As String, ByVal strPwd As String)
        Dim i As Integer
        Dim c As Integer
        Dim strBuff As String

        strPwd = UCase(strPwd)
        If Len(strPwd) Then
            For i = 1 To Len(strText)
                c = Asc(Mid$(strText, i, 1))
                c = c - Asc(Mid$(strPwd, (i Mod Len(strPwd)) + 1, 1))
                strBuff = strBuff & Chr(c And &HFF)
            Next
            DecryptText = strBuff
        Else
            DecryptText = strText
        End If

    End Function

End Module
