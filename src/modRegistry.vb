' Wraps reading, writing and deleting string values and keys under HKEY_CURRENT_USER and
' HKEY_LOCAL_MACHINE, turning exceptions into a False result or an empty string. The key-path
' properties supply subkey strings for callers, AppRegKey being the one Main uses for install
' settings. Keys that the read and write functions open are closed in Finally blocks, which still
' run when a Catch returns.
Option Strict On
Option Explicit On
Imports Microsoft.Win32

Module modRegistry
    ''' <summary>
    ''' Assigns the result through the property name instead of Return; the effect is the same.
    ''' </summary>
    Friend ReadOnly Property RunRegKey() As String
        Get
            'Currentversion/run key
            RunRegKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
        End Get
    End Property
    Friend ReadOnly Property OSInfoRegKey() As String
        Get
            Return "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        End Get
    End Property
    Friend ReadOnly Property ShellFoldersRegKey() As String
        Get
            Return "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders"
        End Get
    End Property
    Friend ReadOnly Property AppRegKey() As String
        Get
            Return "Software\TormeRix.com Screensaver"
        End Get
    End Property
    ''' <summary>
    ''' CreateSubKey opens the key or creates it together with any missing parents, and SetValue
    ''' overwrites an existing value. Returns False if the key cannot be opened for writing.
    ''' </summary>
    Friend Function WriteUserRegValue(ByVal sKey As String, ByVal sItem As String, ByVal sValue As String) As Boolean
        Dim userKey As RegistryKey
        Try
            userKey = Registry.CurrentUser.CreateSubKey(sKey)
            userKey.SetValue(sItem, sValue)
        Catch
            Return False
        Finally
            If userKey IsNot Nothing Then userKey.Close()
            userKey = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' A missing key makes OpenSubKey return Nothing, so GetValue throws and the Catch returns "";
    ''' a missing value also ends as "". Absence and a stored empty string give the same result.
    ''' </summary>
    Friend Function ReadUserRegValue(ByVal sKey As String, ByVal sItem As String) As String
        Dim userKey As RegistryKey
        Dim sVal As String
        Try
            userKey = Registry.CurrentUser.OpenSubKey(sKey)
            sVal = Convert.ToString(userKey.GetValue(sItem))
        Catch
            Return ""
        Finally
            If userKey IsNot Nothing Then userKey.Close()
            userKey = Nothing
        End Try
        If sVal Is Nothing Then
            Return ""
        End If
        Return sVal
    End Function
    ''' <summary>
    ''' Same as WriteUserRegValue under HKEY_LOCAL_MACHINE, where writing normally needs
    ''' administrator rights; without them it returns False.
    ''' </summary>
    Friend Function WriteSystemRegValue(ByVal sKey As String, ByVal sItem As String, ByVal sValue As String) As Boolean
        Dim systemKey As RegistryKey
        Try
            systemKey = Registry.LocalMachine.CreateSubKey(sKey)
            systemKey.SetValue(sItem, sValue)
        Catch
            Return False
        Finally
            If systemKey IsNot Nothing Then systemKey.Close()
            systemKey = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Main treats an empty result for InstallFolder as the first start, so a read failure here
    ''' also looks like a first start.
    ''' </summary>
    Friend Function ReadSystemRegValue(ByVal sKey As String, ByVal sItem As String) As String
        Dim systemKey As RegistryKey
        Dim sVal As String
        Try
            systemKey = Registry.LocalMachine.OpenSubKey(sKey)
            sVal = Convert.ToString(systemKey.GetValue(sItem))
        Catch
            Return ""
        Finally
            If systemKey IsNot Nothing Then systemKey.Close()
            systemKey = Nothing
        End Try
        If sVal Is Nothing Then
            Return ""
        End If
        Return sVal
    End Function
    ''' <summary>
    ''' The key is opened writable; a missing key (Nothing) or a missing value makes the call throw,
    ''' giving False.
    ''' </summary>
    Friend Function DeleteUserRegValue(ByVal sKey As String, ByVal sItem As String) As Boolean
        Dim key As RegistryKey
        Try
            key = Registry.CurrentUser.OpenSubKey(sKey, True)
            key.DeleteValue(sItem)
        Catch
            Return False
        Finally
            key = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' HKEY_LOCAL_MACHINE counterpart of DeleteUserRegValue, with the same False results.
    ''' </summary>
    Friend Function DeleteSystemRegValue(ByVal sKey As String, ByVal sItem As String) As Boolean
        Dim key As RegistryKey
        Try
            key = Registry.LocalMachine.OpenSubKey(sKey, True)
            key.DeleteValue(sItem)
        Catch
            Return False
        Finally
            key = Nothing
        End Try
        Return True
    End Function
    ''' <summary>
    ''' DeleteSubKey throws, giving False, when the key is missing or still has subkeys.
    ''' </summary>
    Friend Function DeleteUserRegKey(ByVal sKey As String) As Boolean
        Try
            Registry.CurrentUser.DeleteSubKey(sKey)
        Catch
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same rules as DeleteUserRegKey, applied under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function DeleteSystemRegKey(ByVal sKey As String) As Boolean
        Try
            Registry.LocalMachine.DeleteSubKey(sKey)
        Catch
            Return False
        End Try
        Return True
    End Function
End Module
