''' <summary>
''' Keeps the program's options in shared fields and moves them to and from values under one
''' current-user registry key. LoadFromRegistry fills every field through ReadValue, which falls
''' back to that setting's default when the key or the value is missing. SaveToRegistry writes every
''' field back and creates the key if it is absent. Callers read and set the fields directly, so a
''' change outlasts the session only once SaveToRegistry runs.
''' </summary>
Public Class clsSettings
    Private Const KeyPath As String = "HKEY_CURRENT_USER\Software\TmdbCheck"

    Public Shared ShowNonContributable As Boolean
    Public Shared NarrowSearch As Boolean
    Public Shared IncludeAdult As Boolean
    Public Shared OpacitySelected As Single
    Public Shared OpacityUnselected As Single
    Public Shared DblClickTab As Integer

    ''' <summary>
    ''' Reads every setting from the registry; a value that is absent takes its default.
    ''' </summary>
    Public Shared Sub LoadFromRegistry()
        ShowNonContributable = CBool(ReadValue("ShowNonContributable", False))
        NarrowSearch = CBool(ReadValue("NarrowSearch", False))
        IncludeAdult = CBool(ReadValue("IncludeAdult", False))
        ' Registry.SetValue stores a Boolean or Single as text, such as "True" or "0.75", so CBool
        ' and CSng parse it back with the current culture; only the Integer is stored as a DWORD.
        OpacitySelected = CSng(ReadValue("OpacitySelected", 1))
        OpacityUnselected = CSng(ReadValue("OpacityUnselected", 0.5))
        DblClickTab = CInt(ReadValue("DblClickTab", 1))
    End Sub

    Public Shared Sub SaveToRegistry()
        Microsoft.Win32.Registry.SetValue(KeyPath, "ShowNonContributable", ShowNonContributable)
        Microsoft.Win32.Registry.SetValue(KeyPath, "NarrowSearch", NarrowSearch)
        Microsoft.Win32.Registry.SetValue(KeyPath, "IncludeAdult", IncludeAdult)
        Microsoft.Win32.Registry.SetValue(KeyPath, "OpacitySelected", OpacitySelected)
        Microsoft.Win32.Registry.SetValue(KeyPath, "OpacityUnselected", OpacityUnselected)
        Microsoft.Win32.Registry.SetValue(KeyPath, "DblClickTab", DblClickTab)
    End Sub

    Private Shared Function ReadValue(Name As String, DefaultValue As Object) As Object
        ' GetValue gives Nothing when the key is missing and the default when only the value is.
        Return If(Microsoft.Win32.Registry.GetValue(KeyPath, Name, DefaultValue), DefaultValue)
    End Function

End Class
