' Wraps the Win32 INI profile functions for one file whose path is fixed at construction, letting
' callers list section names, read a section's entries, read a single value and write a value.
' Each reader fills a space-padded buffer through the ANSI entry points and then cuts the result
' at null characters. Any exception is reported in a critical message box instead of being
' rethrown, so callers receive Nothing or an empty string.
Imports System.Runtime.InteropServices.Marshal

Public Class ediIniD

    ''' <summary>
    ''' Title shown on every error message box.
    ''' </summary>
    Private Const mcst_strProgramName As String = "INIファイル編集"

    ''' <summary>
    ''' Path passed unchanged to every API call; it is set only by the constructor.
    ''' </summary>
    Private m_strIniFileName As String

    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias _
        "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
	''' <summary>
	''' The ANSI ("A") entry points are used; each ByVal String without MarshalAs is a buffer that the API fills
	''' in place.
	''' </summary>
	Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias _
		"GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, _
		<MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
		<MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As String, _
		ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileSection Lib "KERNEL32.DLL" Alias _
        "GetPrivateProfileSectionA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String, _
        ByVal lpReturnedString As String, ByVal nSize As Integer, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileSectionNames Lib "KERNEL32.DLL" Alias _
        "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As String, ByVal nSize As Integer, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    Public Sub New(ByVal strIniFileName As String)
        m_strIniFileName = strIniFileName
    End Sub

    Public Function gfnc_strGetSectionNames() As String()

        Dim strArray As String() = Nothing
        Dim strBuffer As String

        Try
            ' The buffer holds 1024 characters, and a longer list of section names is cut short by
            ' the API.
            strBuffer = Space(1024)
            GetPrivateProfileSectionNames(strBuffer, Len(strBuffer), m_strIniFileName)
            ' The character count the API returns is ignored and the whole buffer is split, so
            ' elements after the list's closing null are returned as well.
            strArray = strBuffer.Split(Chr(0))
        Catch ex As Exception
            MsgBox("値の取得に失敗しました。", MsgBoxStyle.Critical, mcst_strProgramName)
        End Try

        gfnc_strGetSectionNames = strArray

    End Function
    Public Function gfnc_strGetKeyNames(ByVal strSectionName As String) As String()

        Dim strArray As String() = Nothing
        Dim strBuffer As String

        Try
            strBuffer = Space(1024)
            ' Each entry comes back as a whole "key=value" line, not just the key, separated by
            ' nulls as above.
            GetPrivateProfileSection(strSectionName, strBuffer, Len(strBuffer), m_strIniFileName)
            strArray = strBuffer.Split(Chr(0))
        Catch ex As Exception
            MsgBox("値の取得に失敗しました。", MsgBoxStyle.Critical, mcst_strProgramName)
        End Try

        gfnc_strGetKeyNames = strArray
    End Function

    Public Function gfnc_strGetIni(ByVal strSection As String, ByVal strKey As String, Optional ByVal strDefaults As String = "") As String

        Dim strValue As String = ""

        Try
            ' A 255-character buffer caps the length of the value that can be read back.
            Dim strTemp As String = Space(255)
			GetPrivateProfileString(strSection, strKey, strDefaults, strTemp, Len(strTemp), m_strIniFileName)
            ' InStr is 1-based, so "abc" followed by a null gives 4, and Left keeps 3 characters;
            ' if no null is found, Left gets -1, throws, and the method returns "".
            strValue = Left(strTemp, InStr(strTemp, Chr(0)) - 1)
        Catch ex As Exception
            MsgBox("値の取得に失敗しました。", MsgBoxStyle.Critical, mcst_strProgramName)
        End Try

        gfnc_strGetIni = strValue

    End Function
    Public Sub gsub_putIni(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String)

        '----- Iniファイルの書込み --------------------------------
        Try
            ' The Integer result is not checked, so only an exception raised by the call itself
            ' reaches the message box.
            WritePrivateProfileString(strSection, strKey, strValue, m_strIniFileName)
        Catch ex As Exception
            MsgBox("値の更新に失敗しました。", MsgBoxStyle.Critical, mcst_strProgramName)
        End Try
        '----- 処理終了 --------------------------------------------------------------

    End Sub

End Class
