Imports System.Runtime.InteropServices

Namespace SAM

    ''' <summary>
    ''' File work under the account that the configuration names (ImpersonationUser,
    ''' ImpersonationPassword) on the file server: Logon signs that account on and impersonates
    ''' it, Logoff ends it. Windows only.
    ''' </summary>
    Public Class ClsSecurity
        ''' <summary>
        ''' A NEW_CREDENTIALS logon keeps the caller's own identity locally and uses the configured
        ''' account only for outgoing network access, such as the file server. Windows accepts this
        ''' logon type only with the WINNT50 provider.
        ''' </summary>
        Private Const LOGON32_LOGON_NEW_CREDENTIALS As Integer = 9
        Private Const LOGON32_PROVIDER_WINNT50 As Integer = 3
        ''' <summary>
        ''' Holds the token from Logon until Logoff, which resets it to Zero so that a second Logoff
        ''' closes nothing.
        ''' </summary>
        Private hToken As IntPtr = IntPtr.Zero

        <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
        Private Shared Function LogonUser(ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String,
                                          ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
        End Function

        <DllImport("advapi32.dll", SetLastError:=True)>
        Private Shared Function ImpersonateLoggedOnUser(ByVal hToken As IntPtr) As Boolean
        End Function

        <DllImport("advapi32.dll", SetLastError:=True)>
        Private Shared Function RevertToSelf() As Boolean
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
        End Function

        Private Shared ReadOnly Property Account As String
            Get
                Return System.Configuration.ConfigurationManager.AppSettings("ImpersonationUser")
            End Get
        End Property

        ''' <summary>True when an account is configured for file work and the caller is not it.</summary>
        Public Function IsImpersonation(ByVal strCurrentUser As String) As Boolean
            ' A missing or empty ImpersonationUser gives False. The names are compared ignoring
            ' case, so "Files" and "FILES" count as the same account.
            Return Not String.IsNullOrEmpty(Account) AndAlso Not String.Equals(Account, strCurrentUser, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Sub Logon(ByVal strMachineName As String)
            ' The machine name goes in as the domain, so the account is resolved on the file
            ' server.
            If Not LogonUser(Account, strMachineName, System.Configuration.ConfigurationManager.AppSettings("ImpersonationPassword"),
                             LOGON32_LOGON_NEW_CREDENTIALS, LOGON32_PROVIDER_WINNT50, hToken) Then
                Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
            End If
            If Not ImpersonateLoggedOnUser(hToken) Then
                ' The error is read before Logoff, whose own API calls could replace the last
                ' Win32 error.
                Dim intError = Marshal.GetLastWin32Error()
                ' Closes the token opened above, so a failed impersonation leaves no handle open.
                Logoff()
                Throw New ComponentModel.Win32Exception(intError)
            End If
        End Sub

        Public Sub Logoff()
            RevertToSelf()
            If hToken <> IntPtr.Zero Then CloseHandle(hToken)
            hToken = IntPtr.Zero
        End Sub
    End Class

End Namespace
