' Reads and writes one INI file through the Windows private-profile functions in kernel32. The
' constructor only stores the file path, and each GetIniString or SetIniString call passes that
' path to the API, so no file stays open between calls and the calls can come in any order.
' GetIniString reads into a 4096-character buffer, so a longer value comes back cut short. When
' the key is missing it returns lpszDefault, or an empty string when no default is given.
Option Strict On
Imports System.Text
Imports System.Runtime.InteropServices

Public Class NIni
    'FYI: http://www.pinvoke.net/default.aspx/kernel32.GetPrivateProfileString

    Private Const BUFF_LEN As Integer = 4096
    ''' <summary>
    ''' Passed to every API call as given. A bare file name with no folder is looked up by Windows
    ''' in the Windows directory, not in the current directory.
    ''' </summary>
    Private m_strIniFileName As String

    'GetPrivateProfileString関数のインポート
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function GetPrivateProfileString( _
            <MarshalAs(UnmanagedType.LPTStr)> ByVal lpApplicationName As String, _
            <MarshalAs(UnmanagedType.LPTStr)> ByVal lpKeyName As String, _
            <MarshalAs(UnmanagedType.LPTStr)> ByVal lpDefault As String, _
            <MarshalAs(UnmanagedType.LPTStr)> ByVal lpReturnedString As StringBuilder, _
            ByVal nSize As UInteger, _
            <MarshalAs(UnmanagedType.LPTStr)> ByVal lpFileName As String) _
        As UInteger
    End Function

    'インポート：WritePrivateProfileString
    <DllImport("kernel32.dll", EntryPoint:="WritePrivateProfileString")> _
    Private Shared Function WritePrivateProfileString( _
            ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFilename As String) _
        As Boolean
    End Function

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strIniFileName"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strIniFileName As String)
        'INIファイルパスの保持
        Me.m_strIniFileName = strIniFileName
    End Sub

    'クローズ
    Public Sub Close()
        ' The class holds no handle of its own, because each API call opens and closes the file
        ' itself.
        Finalize()
    End Sub

    ''' <summary>
    ''' セクションからINI情報を取得
    ''' </summary>
    ''' <param name="lpszSection"></param>
    ''' <param name="lpszEntry"></param>
    ''' <param name="lpszDefault"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIniString(ByVal lpszSection As String, ByVal lpszEntry As String, Optional ByVal lpszDefault As String = Nothing) As String

        '返り値を作成
        Dim RetBuf As New StringBuilder(BUFF_LEN)

        'INIファイルより読み込み
        Dim RetVal As UInteger = GetPrivateProfileString( _
            lpszSection, _
            lpszEntry, _
            lpszDefault, _
            RetBuf, _
            Convert.ToUInt32(RetBuf.Capacity), _
            Me.m_strIniFileName _
        )

        ' 取得した値の返却
        Return RetBuf.ToString()
    End Function

    'INIファイルにセクションを書き込む
    Public Function SetIniString(ByVal lpszSection As String, ByVal lpszEntry As String, ByVal lpszString As String) As Boolean
        ' Returns the API's success flag. A Nothing entry makes the API delete the whole section,
        ' and a Nothing value deletes just that entry.
        Return WritePrivateProfileString( _
            lpszSection, _
            lpszEntry, _
            lpszString, _
            m_strIniFileName _
        )
    End Function

End Class
