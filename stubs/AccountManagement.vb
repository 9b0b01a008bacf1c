' Stand-in for System.DirectoryServices.AccountManagement (the Windows sign-in service: local
' accounts and Active Directory), which Mono does not have. Only UserPrincipal.Current.DisplayName,
' read by udtUser_Parameters.Initialisation (00_Declarations_common.vb:562).

Imports System.IO

Namespace Global.System.DirectoryServices.AccountManagement

    ''' <summary>
    ''' The account this program runs under.
    ''' </summary>
    Public Class UserPrincipal

        Private Sub New(tDisplay_name As String)
            DisplayName = tDisplay_name
        End Sub

        ''' <summary>
        ''' The account of the user running this program, read anew on each call.
        ''' </summary>
        Public Shared ReadOnly Property Current As UserPrincipal
            Get
                Return New UserPrincipal(Display_name_of(Environment.UserName))
            End Get
        End Property

        ''' <summary>
        ''' The account's full name: on Linux the first field of its GECOS entry in /etc/passwd
        ''' ("&" there standing for the capitalised login name), and the login name where that is
        ''' missing or empty (or there is no /etc/passwd).
        ''' </summary>
        Public ReadOnly Property DisplayName As String

        Private Shared Function Display_name_of(tLogin As String) As String
            Const Passwd As String = "/etc/passwd"

            If File.Exists(Passwd) Then
                For Each tLine As String In File.ReadLines(Passwd)
                    ' name:password:uid:gid:gecos:home:shell, and gecos is "Full Name,room,phone,...".
                    Dim tFields As String() = tLine.Split(":"c)
                    If tFields.Length >= 5 AndAlso tFields(0) = tLogin Then
                        Dim tFull_name As String = tFields(4).Split(","c)(0).Trim()
                        ' An "&" in the full name stands for the login name, capitalised.
                        If tFull_name.Contains("&") AndAlso tLogin <> "" Then
                            tFull_name = tFull_name.Replace("&", Char.ToUpperInvariant(tLogin(0)) & tLogin.Substring(1))
                        End If
                        If tFull_name <> "" Then Return tFull_name
                        Exit For
                    End If
                Next
            End If

            Return tLogin
        End Function

    End Class

End Namespace
