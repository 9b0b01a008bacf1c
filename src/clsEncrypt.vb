Public Class clsEncrypt
    Public Const cclsEncrypt_version As Date = #4/8/2021#

    ''' <summary>
    ''' Appended to uCrypt.Private_key to make this class's key. The values this class gives out
    ''' (the registration submission code is stored in the preferences and emailed) then never share
    ''' a keystream with Crypt_rc4_fn on the bare key, which makes and checks the registration
    ''' codes; with a shared keystream a known submission code would reveal them.
    ''' </summary>
    Private Const cKey_suffix As String = "|clsEncrypt"

    ''' <summary>
    ''' Size of the label below in characters. Jet database passwords hold at most 20 characters,
    ''' and 10 characters of text give 20 hexadecimal digits.
    ''' </summary>
    Private Const cLIS_password_length As Integer = 20

#Region "Encrypt LIS"

    ''' <summary>
    ''' The password of the memory database: the fixed label "LIS memory" encrypted with
    ''' Encrypt_it_fn, i.e. derived from uCrypt.Private_key, 20 hexadecimal digits. Nothing is
    ''' logged, because Database_instantiate calls this while the log itself is being written.
    ''' </summary>
    Public Shared Function Encrypt_LIS_fn() As String

        Encrypt_LIS_fn = Strings.Left(Encrypt_it_fn("LIS memory", True, 0), cLIS_password_length)

    End Function

#End Region

#Region "Encrypt it"

    ''' <summary>
    ''' RC4 (Crypt_rc4_fn) on uCrypt.Private_key with this class's suffix. tEncrypt True encrypts
    ''' tText to hexadecimal text; False decrypts such text.
    ''' tN is the size of the groups the cyphertext is written in, joined by "-": the registration
    ''' submission code, which people copy and email, is made with 4 and reads "1A2B-3C4D-...";
    ''' 0 (the stored values decrypted at the admin login and for FTP) is one unbroken string.
    ''' Decrypting ignores tN and takes either form, dashes and spaces being dropped.
    ''' A value to decrypt that is not a cyphertext (not hexadecimal once the dashes are dropped)
    ''' is a failure: it gives "", with a log line. An empty tText gives "".
    ''' The outcome is in uOp.Success.
    ''' </summary>
    Public Shared Function Encrypt_it_fn(ByVal tText As String, ByVal tEncrypt As Boolean, ByVal tN As Integer) As String
        Dim uLoc As New udtLocals : uLoc.Subr = udtApplication_subroutine_names.Encrypt_it_fn
        Dim n As Integer
        ' Log_write clears uOp.Subr and uOp.Called_from; the caller's values are put back.
        Dim tOp_subr As String = uOp.Subr
        Dim tOp_called_from As String = uOp.Called_from

        Encrypt_it_fn = ""
        If tText Is Nothing Then tText = ""

        ' The key must be present before anything is encrypted with it.
        If uCrypt.Private_key = "" Then uCrypt.Initialise()

        If tText = "" Then
            uOp.Success = True
            Exit Function
        End If

        If tEncrypt Then

            uLoc.Action = "Encrypt"
            uLoc.Response = Crypt_rc4.Crypt_rc4_fn(tText, uCrypt.Private_key & cKey_suffix, True)
            If Not uOp.Success Then
                Stop
                uOp.Success = False
                Exit Function
            End If

            uLoc.Action = "Group"
            ' With tN = 4, "1A2B3C4D5E" becomes "1A2B-3C4D-5E".
            If tN > 0 Then
                For n = 1 To Len(uLoc.Response) Step tN
                    If n > 1 Then Encrypt_it_fn &= "-"
                    Encrypt_it_fn &= Mid(uLoc.Response, n, tN)
                Next
            Else
                Encrypt_it_fn = uLoc.Response
            End If
            uOp.Success = True

        Else

            uLoc.Action = "Check cyphertext"
            uLoc.Msg = Replace(Replace(Trim(tText), "-", ""), " ", "")
            If uLoc.Msg = "" Or Len(uLoc.Msg) Mod 2 <> 0 Or uLoc.Msg Like "*[!0-9A-Fa-f]*" Then
                ' Logged without the value, as it may be a password.
                uLoc.Action = "Not a cyphertext"
                uLoc.Error_count += 1 : uLoc.Status = "Failed" : uLoc.Success = udtBoolean_extended.False_
                Kernel_common.Log_write(uLoc, 0)
                uOp.Subr = tOp_subr : uOp.Called_from = tOp_called_from
                uOp.Success = False
                Exit Function
            End If

            uLoc.Action = "Decrypt"
            Encrypt_it_fn = Crypt_rc4.Crypt_rc4_fn(uLoc.Msg, uCrypt.Private_key & cKey_suffix, False)

        End If

    End Function

#End Region

End Class
