Option Strict Off
Option Explicit On
Module basIniFile

    Public sIniFile As String

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nBuffSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpSectionName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The value comes back as "" when the key is missing and sDefValue is empty, and also when the
    ''' key exists with an empty value. The two cases cannot be told apart.
    ''' </summary>
    Public Function ProfileGetItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sDefValue As String, ByVal sIniFile As String) As String
        'Description:        Retrieves an entry from .INI file
        'Arguments:          sSection - String, name of file section
        '                    sKeyName - String, name of key in the section
        '                    sDefValue - Default value of the item
        'Function Returns:   String, contains the value of sKeyName from .INI file
        Dim sReturnedString As String
        Dim lResult As Long
        Dim lBuffSize As Long
        ' The API copies into this preallocated buffer, so values longer than 2048 characters come
        ' back cut short.
        sReturnedString = Space$(2048)
        lBuffSize = Len(sReturnedString)
        lResult = GetPrivateProfileString(sSection, sKeyName, sDefValue, sReturnedString, lBuffSize, sIniFile)
        ' lResult is the number of characters copied, not counting the terminator, so Left$ drops
        ' the unused padding.
        If lResult > 0 Then
            ProfileGetItem = Left$(sReturnedString, lResult)
        Else
            ProfileGetItem = ""
        End If
    End Function

    Public Sub ProfileSaveItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String, ByVal sIniFile As String)
        'Description:        Saves a value to the .INI file
        'Arguments:          sSection - String, name of file section
        '                    sKeyName - String, name of key in the section
        '                    sValue - String, contains the string to write
        WritePrivateProfileString(sSection, sKeyName, sValue, sIniFile)
    End Sub

    Public Sub ProfileDeleteItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sIniFile As String)
        'Description:       Delete an item from .INI file
        'Arguments:         sSection - String, name of file section
        '                   sKeyName - String, name of key in the section
        ' A null value removes the key instead of writing an empty one.
        WritePrivateProfileString(sSection, sKeyName, vbNullString, sIniFile)
    End Sub

    Public Sub ProfileDeleteSection(ByVal sSection As String, ByVal sIniFile As String)
        'Description:       Delete a section (and all of its items) from .INI file
        'Arguments:         sSection - String, name of file section
        '                   sIniFile - .INI file name
        ' A null key name together with a null value removes the whole section.
        WritePrivateProfileString(sSection, vbNullString, vbNullString, sIniFile)
    End Sub

End Module
