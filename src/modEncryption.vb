Module modEncryption
    Public Sub Encode_Decode_Password(ByRef password As String, ByRef UserCode As Integer)
        'password is BYREF so return values are in password itself

        Dim pos As Short
        Dim nchar As Short
        Dim kcode As Short
        Dim rcode As Short

        ' start converting integers here
        For pos = 1 To Len(password)
            nchar = Asc(Mid(password, pos, 1))
            ' generate key sequence
            Select Case nchar
                Case 48 To 57
                    kcode = nchar - 48
                Case 63 To 90
                    kcode = nchar - 53
                Case 97 To 122
                    kcode = nchar - 59
                Case Else
                    kcode = -1
            End Select
            ' do the bit shifts here
            If kcode >= 0 Then
                UserCode = ((UserCode * 69) + 47) Mod ((2 ^ 15))
                rcode = UserCode And (2 ^ 6) - 1
                kcode = kcode Xor rcode
                Select Case kcode
                    Case 0 To 9
                        nchar = kcode + 48
                    Case 10 To 37
                        nchar = kcode + 53
                    Case 38 To 63
                        nchar = kcode + 59
                End Select
                'store key sequence
                Mid(password, pos, 1) = Chr(nchar)
            End If
        Next
    End Sub

End Module
