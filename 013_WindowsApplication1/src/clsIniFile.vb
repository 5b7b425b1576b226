' Reads and writes an INI file whose path is set through INIFileName, which must be assigned
' before any other call. GetValue scans the file as text itself, while WriteValue, GetSection and
' GetSectionKeys call the ANSI Windows profile functions on the same path. Misses and read errors
' come back as empty strings rather than exceptions.
Option Strict Off
Option Explicit On

Public Class clsIniFile
    '***************************************************************************
    '* Class         : clsIniFile
    '* Description   : Read/Write access to an INI File
    '***************************************************************************

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Character capacity of the buffers handed to the profile functions; a section whose text is
    ''' longer comes back cut short.
    ''' </summary>
    Private Const BufferSize As Long = 4096

    ''' <summary>
    ''' File path used by every method.
    ''' </summary>
    Private strIniFile As String
    Private strIniFolder As String
    Private Sections As New ArrayList

    Public CommentString As String = ";"  ' Semicolon

    Public Property INIFileName() As String
        Get
            Return strIniFile
        End Get
        Set(ByVal Value As String)
            strIniFile = Value
        End Set
    End Property

    Public Property INIFolderName() As String
        Get
            Return strIniFolder
        End Get
        Set(ByVal Value As String)
            strIniFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' A missing file, a missing section or key, or any read error yields "".
    ''' </summary>
    Public Function GetValue(ByVal strSection As String, _
                             ByVal strKey As String) As Object
        '-----------------------------------------------------------------------------
        ' Returns the value of the settings relating to strSection.strKey
        '-----------------------------------------------------------------------------
        Dim objIniFileInfo As System.IO.FileInfo
        Dim strTextLine As String
        Dim strKeyValue() As String
        Dim objIniFile As System.IO.FileStream
        Dim objIniFileSR As System.IO.StreamReader
        Dim strFileName As String
        Dim strReadValue As String
        Dim blnFound As Boolean = False
        strFileName = strIniFile
        objIniFileInfo = New System.IO.FileInfo(strFileName)
        strReadValue = ""
        ReDim strKeyValue(-1)
        Try
            If Not objIniFileInfo.Exists Then
                Return ""
            End If

            ' FileShare.ReadWrite lets the file be read while another process has it open for
            ' writing.
            objIniFile = New System.IO.FileStream(strFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            objIniFileSR = New System.IO.StreamReader(objIniFile)
            Do While objIniFileSR.Peek() > -1
                strTextLine = objIniFileSR.ReadLine
                ' Any line containing strSection anywhere, compared case-insensitively, is taken
                ' as the section header; only the first such line is searched.
                If InStr(1, strTextLine, strSection, CompareMethod.Text) Then
                    Do
                        strTextLine = objIniFileSR.ReadLine
                        ' The section ends at end of file or at the next line whose first
                        ' non-blank character is "[".
                        If strTextLine Is Nothing OrElse Left(LTrim(strTextLine), 1) = "[" Then
                            Exit Do
                        ElseIf InStr(1, strTextLine, strKey, CompareMethod.Text) > 0 AndAlso InStr(strTextLine, "=") > 0 Then
                            ' The part after the first "=" is returned untrimmed and stops at any
                            ' second "=": "Browser=view.exe" gives "view.exe", "IIS = 1" gives "
                            ' 1", and "a=b=c" gives "b".
                            strKeyValue = Split(strTextLine, "=")
                            blnFound = True
                            Exit Do
                        End If
                    Loop
                    ' After the first matching header the scan stops, whether or not the key was
                    ' found.
                    Exit Do
                End If
            Loop
            objIniFileSR.Close()
            objIniFile.Close()
        Catch objException As Exception

        End Try
        If blnFound = True Then
            Return strKeyValue(1)
        Else
            Return ""
        End If
    End Function

    Public Sub WriteValue(ByVal strSection As String, _
                     ByVal strKey As String, _
                     ByVal vntValue As Object)
        '-----------------------------------------------------------------------------
        ' Writes the value of the settings relating to strSection.strKey
        '-----------------------------------------------------------------------------
        WritePrivateProfileString(strSection, strKey, CStr(vntValue), strIniFile)
    End Sub

    Public Function GetSection(ByVal strSection As String) As Object
        '-----------------------------------------------------------------------------
        ' Returns an array of the entries in section strSection
        '-----------------------------------------------------------------------------
        Dim strBuffer As String
        Dim lngResult As Long

        strBuffer = Space(BufferSize)
        lngResult = GetPrivateProfileSection(strSection, strBuffer, BufferSize, strIniFile)
        ' The API fills the buffer with null-terminated "key=value" entries, and the count it
        ' returns covers them, so "a=1\0b=2\0" splits into {"a=1","b=2",""} with a trailing empty
        ' element.
        Return Split(Left(strBuffer, lngResult), Chr(0))

    End Function


    Public Function GetSectionKeys(ByVal strSection As String) As Object
        '-----------------------------------------------------------------------------
        ' Returns an array of the keys in section strSection
        '-----------------------------------------------------------------------------
        Dim strBuffer As String
        Dim lngResult As Long
        Dim strValue As String = Nothing
        Dim Default1 As String = Nothing

        strBuffer = Space(BufferSize)
        ' Passing Nothing as the key name makes the API return every key name in the section,
        ' null-separated, which splits the same way as in GetSection.
        lngResult = GetPrivateProfileString(strSection, strValue, Default1, strBuffer, BufferSize, strIniFile)
        Return Split(Left(strBuffer, lngResult), Chr(0))

    End Function

End Class
