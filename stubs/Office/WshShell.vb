' Stand-in for Windows Script Host's WScript.Shell, which is not to be had off Windows: its
' registry calls on HKEY_CURRENT_USER, done on Microsoft.Win32.Registry (Mono keeps it under
' ~/.mono/registry). CreateObject("WSCRIPT.SHELL") finds it by its ProgId.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

<ProgId("WScript.Shell")>
Public Class WshShell

    ''' <summary>Splits "HKEY_CURRENT_USER\Key\Value" into the key's path and the value's name.</summary>
    Private Shared Function KeyPath(ByVal Name As String, ByRef ValueName As String) As String
        Dim first = Name.IndexOf("\"c), last = Name.LastIndexOf("\"c)
        If first < 0 OrElse Name.Substring(0, first).ToUpperInvariant() <> "HKEY_CURRENT_USER" Then
            Throw New ArgumentException("Invalid root in registry key """ & Name & """.")
        End If
        ValueName = Name.Substring(last + 1)
        Return Name.Substring(first + 1, Math.Max(last - first - 1, 0))
    End Function

    ''' <summary>A value that is not there raises an error, as Windows Script Host does.</summary>
    Public Function RegRead(ByVal Name As String) As Object
        Dim valueName As String = Nothing
        Using key = Registry.CurrentUser.OpenSubKey(KeyPath(Name, valueName))
            Dim value = key?.GetValue(valueName)
            If value Is Nothing Then Throw New ArgumentException("Unable to open registry key """ & Name & """ for reading.")
            Return value
        End Using
    End Function

    ''' <summary>Type is "REG_SZ" (the default) or "REG_DWORD".</summary>
    Public Sub RegWrite(ByVal Name As String, ByVal Value As Object, Optional ByVal Type As String = "REG_SZ")
        Dim valueName As String = Nothing
        Using key = Registry.CurrentUser.CreateSubKey(KeyPath(Name, valueName))
            If Type = "REG_DWORD" Then
                key.SetValue(valueName, CInt(Value), RegistryValueKind.DWord)
            Else
                key.SetValue(valueName, CStr(Value), RegistryValueKind.String)
            End If
        End Using
    End Sub

    Public Sub RegDelete(ByVal Name As String)
        Dim valueName As String = Nothing
        Using key = Registry.CurrentUser.OpenSubKey(KeyPath(Name, valueName), True)
            If key?.GetValue(valueName) Is Nothing Then Throw New ArgumentException("Unable to remove registry key """ & Name & """.")
            key.DeleteValue(valueName)
        End Using
    End Sub

End Class
