Module Crypt_rc4
    Public Const cCrypt_rc4_version As Date = #4/15/2021#

#Region "Crypt rc4"

    ''' <summary>
    ''' RC4 with tKey. With tEncrypt True, tText is plain text and the result is the cyphertext as
    ''' hexadecimal text, two upper-case digits a byte, so 3 bytes give 6 digits. With tEncrypt
    ''' False (the default), tText must be such hexadecimal text, in either case and with any spaces
    ''' ignored, and the result is the plain text. Text and key go to bytes as UTF-8.
    ''' Nothing is thrown. Text to decrypt that is not hexadecimal (or has an odd number of digits),
    ''' and an empty key, give "" with a log line and uOp.Success False; an
    ''' empty tText gives "" with uOp.Success True. Nothing is logged on success, as callers use this inside expressions.
    ''' uCrypt is the working state: Plaintext and Cyphertext hold the last pair, Temp the
    ''' hexadecimal text, and i and j are the keystream indexes of RC4_processor_fn.
    ''' </summary>
    Public Function Crypt_rc4_fn(ByVal tText As String, ByVal tKey As String, Optional ByVal tEncrypt As Boolean = False) As String
        Dim uLoc As New udtLocals : uLoc.Subr = udtApplication_subroutine_names.Crypt_rc4_fn
        Dim tData() As Byte
        Dim tResult() As Byte
        Dim n As Integer
        ' The log line on failure goes through Log_write, which clears uOp.Subr and
        ' uOp.Called_from; the caller's values are put back afterwards.
        Dim tOp_subr As String = uOp.Subr
        Dim tOp_called_from As String = uOp.Called_from

        Crypt_rc4_fn = ""
        If tText Is Nothing Then tText = ""

        On Error GoTo Error_handler

        uLoc.Action = "Check key"
        If tKey = "" Then
            uLoc.Msg = "The key is empty."
            uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_
            GoTo Exit_function
        End If

        If tEncrypt Then

            uLoc.Action = "Encrypt"
            uCrypt.Plaintext = tText
            tData = System.Text.Encoding.UTF8.GetBytes(tText)
            tResult = RC4_processor_fn(tData, System.Text.Encoding.UTF8.GetBytes(tKey))

            ' "0A-1F-..." without the dashes.
            uCrypt.Temp = Replace(BitConverter.ToString(tResult), "-", "")
            uCrypt.Cyphertext = uCrypt.Temp
            Crypt_rc4_fn = uCrypt.Cyphertext

        Else

            uLoc.Action = "Check hexadecimal"
            uCrypt.Cyphertext = tText
            uCrypt.Temp = Replace(Trim(tText), " ", "")
            ' Like's [!...] list matches any one character outside it, so the test is True as soon
            ' as one character is not a hexadecimal digit.
            If Len(uCrypt.Temp) Mod 2 <> 0 Or uCrypt.Temp Like "*[!0-9A-Fa-f]*" Then
                uLoc.Msg = "Not a cyphertext."
                uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_
                GoTo Exit_function
            End If

            uLoc.Action = "Decrypt"
            ' An empty text gives ReDim tData(-1), an empty array.
            ReDim tData(Len(uCrypt.Temp) \ 2 - 1)
            For n = 0 To UBound(tData)
                tData(n) = Convert.ToByte(Mid(uCrypt.Temp, n * 2 + 1, 2), 16)
            Next
            tResult = RC4_processor_fn(tData, System.Text.Encoding.UTF8.GetBytes(tKey))

            ' Bytes that are not UTF-8 (a wrong key) become U+FFFD rather than raising.
            uCrypt.Plaintext = System.Text.Encoding.UTF8.GetString(tResult)
            Crypt_rc4_fn = uCrypt.Plaintext

        End If

        uLoc.Success = udtBoolean_extended.True_
        GoTo Exit_function

Error_handler:
        uLoc.Error_number = Err.Number : uLoc.Error_description = Err.Description : uLoc.Error_source = Err.Source
        uLoc.Msg = "Error " & Err.Number & ", " & Err.Description
        Stop
        uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_
        Crypt_rc4_fn = ""
        Resume Exit_function

Exit_function:
        If uLoc.Success <> udtBoolean_extended.True_ Then
            ' Failure is logged; the text itself is not, as it may be a password.
            If uLoc.Msg <> "" Then uLoc.Action = uLoc.Action & ": " & uLoc.Msg
            Kernel_common.Log_write(uLoc, 0)
            uOp.Subr = tOp_subr : uOp.Called_from = tOp_called_from
            uOp.Success = False
        Else
            uOp.Success = True
        End If

    End Function

    ''' <summary>
    ''' The RC4 key schedule and keystream. Returns tData XOR the keystream of tKey, so the same
    ''' call encrypts and decrypts. tKey must hold at least one byte. uCrypt.i and uCrypt.j are the
    ''' two keystream indexes.
    ''' </summary>
    Private Function RC4_processor_fn(ByVal tData() As Byte, ByVal tKey() As Byte) As Byte()
        Dim S(255) As Byte
        Dim tSwap As Byte
        Dim n As Integer
        Dim tResult(UBound(tData)) As Byte

        ' Key schedule: S starts as 0 to 255 and is shuffled by the key, used over and over.
        For n = 0 To 255
            S(n) = CByte(n)
        Next
        uCrypt.j = 0
        For n = 0 To 255
            uCrypt.j = (uCrypt.j + S(n) + tKey(n Mod tKey.Length)) And 255
            tSwap = S(n) : S(n) = S(uCrypt.j) : S(uCrypt.j) = tSwap
        Next

        ' Keystream: one byte of S for each byte of data. Byte + Byte is a Byte in VB and would
        ' overflow, hence CInt.
        uCrypt.i = 0 : uCrypt.j = 0
        For n = 0 To UBound(tData)
            uCrypt.i = (uCrypt.i + 1) And 255
            uCrypt.j = (uCrypt.j + S(uCrypt.i)) And 255
            tSwap = S(uCrypt.i) : S(uCrypt.i) = S(uCrypt.j) : S(uCrypt.j) = tSwap
            tResult(n) = tData(n) Xor S((CInt(S(uCrypt.i)) + CInt(S(uCrypt.j))) And 255)
        Next

        Return tResult

    End Function

#End Region

End Module
