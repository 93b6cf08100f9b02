' Reads, writes and deletes INI keys and sections through the Windows ANSI profile API, naming the
' file on each call. Each routine's own sIniFile parameter hides the module's public field.
Option Strict Off
Option Explicit On

Module basIniFile
	
	Public sIniFile As String
	
	Private Declare Function GetPrivateProfileString Lib "kernel32"  Alias "GetPrivateProfileStringA"(ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nBuffSize As Integer, ByVal lpFileName As String) As Integer
	Private Declare Function WritePrivateProfileString Lib "kernel32"  Alias "WritePrivateProfileStringA"(ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
	
	Function ProfileGetItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sDefValue As String, ByVal sIniFile As String) As String
		Dim RC, nSize As Integer
		Dim sString As String
		' Fixed length spaces.
		sString = Space(2048)
		' Find the length.
		nSize = Len(sString)
		' RC counts the characters copied without the terminator, so Left keeps just the value;
		' longer values are cut to fit the 2048-character buffer, and a missing key yields
		' sDefValue.
		RC = GetPrivateProfileString(sSection, sKeyName, sDefValue, sString, nSize, sIniFile)
		If RC > 0 Then
			ProfileGetItem = Left(sString, RC)
		Else
			ProfileGetItem = ""
		End If
	End Function
	Sub ProfileSaveItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String, ByVal sIniFile As String)
        Call WritePrivateProfileString(sSection, sKeyName, sValue, sIniFile)
	End Sub
	Sub ProfileDeleteItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sIniFile As String)
        ' Passing Nothing as the value removes the key.
        Call WritePrivateProfileString(sSection, sKeyName, Nothing, sIniFile)
	End Sub
	Sub ProfileDeleteSection(ByVal sSection As String, ByVal sIniFile As String)
        ' A null key name removes the whole section with all its keys.
        Call WritePrivateProfileString(sSection, Nothing, Nothing, sIniFile)
	End Sub
	
End Module
