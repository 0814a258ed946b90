' Builds the BranoBex registry paths under the machine and current-user hives, picking the
' WOW6432Node branch when the process runs 64-bit, and reads a named setting from the user path
' first, falling back to the machine path.
Imports Microsoft.Win32

Module Utilities

    ''' <summary>
    ''' Gets the branobex registry key on a machine.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBranoBexRegistryKey() As String

        ' Pointer size in bytes times 8 gives the process bitness, e.g. 8 bytes gives 64.
        Select Case System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) * 8
            Case 32
                Return "HKEY_LOCAL_MACHINE\Software\Evlabex\BranoBex"
            Case 64
                Return "HKEY_LOCAL_MACHINE\Software\WOW6432Node\Evlabex\BranoBex"
            Case Else
                Return "HKEY_LOCAL_MACHINE\Software\Evlabex\BranoBex"
        End Select

    End Function

    ''' <summary>
    ''' Gets the branobex user registry key.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBranoBexUserRegistryKey() As String

        Select Case System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) * 8
            Case 32
                Return "HKEY_CURRENT_USER\Software\Evlabex\BranoBex"
            Case 64
                Return "HKEY_CURRENT_USER\Software\WOW6432Node\Evlabex\BranoBex"
            Case Else
                Return "HKEY_CURRENT_USER\Software\Evlabex\BranoBex"
        End Select

    End Function

    Function GetOldSetting(ByVal settingName As String) As String

        Dim value As String = My.Computer.Registry.GetValue(GetBranoBexUserRegistryKey, settingName, String.Empty)
        ' IsNullOrEmpty covers both a missing key, which yields Nothing, and a missing value,
        ' which yields the String.Empty default.
        If String.IsNullOrEmpty(value) Then
            value = My.Computer.Registry.GetValue(GetBranoBexRegistryKey, settingName, String.Empty)
        End If

        ' Can still be Nothing when the machine key is absent.
        Return value

    End Function

End Module
