' Runs once at startup: it takes an identifier from the first command-line argument, requires a
' fixed second argument, asks a web service for master data about that identifier, and stores the
' reply in an INI file beside the executable before exiting. clsIniFile writes values and reads
' sections and key names through the kernel32 profile functions, but GetValue scans the file as
' plain text. Every method uses INIFileName as the file path, so it must be set before any read or
' write.
Imports System.IO

Public Class clsIniFile
    ''' <summary>
    ''' GetSection and GetSectionKeys both pass this as the buffer size, so each returns at most
    ''' this many characters of section data.
    ''' </summary>
    Const BufferSize As Long = 4096
    Private strIniFile As String
    Private strIniFolder As String
    Private Declare Function GetPrivateProfileString Lib _
       "kernel32" Alias "GetPrivateProfileStringA" _
       (ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Sections As New ArrayList
    Public CommentString As String = ";"


    Public Property INIFileName() As String
        Get
            INIFileName = strIniFile
        End Get
        Set(ByVal Value As String)
            strIniFile = Value
        End Set
    End Property
    Public Property INIFolderName() As String
        Get
            INIFolderName = strIniFolder
        End Get
        Set(ByVal Value As String)
            strIniFolder = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns an empty string if the file is missing, the section or key is absent, or reading
    ''' throws, because the Catch block swallows the exception. Only the first matching key in the
    ''' first matching section is used.
    ''' </summary>
    Public Function GetValue(ByVal strSection As String, ByVal strKey As String)
        Dim lResult As Long
        Dim vKeyVal As String
        Dim bFlgFound As Boolean = False
        Dim fRet As Boolean
        Dim strFullPath As String
        strFullPath = strIniFile
        Dim fInfo As New FileInfo(strFullPath)
        Dim objReader As StreamReader
        Dim objStream As FileStream
        Dim strResult As String = ""
        Dim strArr() As String = New String() {}
        Dim s As String
        ' A missing file short-circuits to an empty result without opening anything.
        If Not fInfo.Exists Then
            GetValue = ""

        Else
            Try

                objStream = New FileStream(strFullPath, FileMode.Open)

                objReader = New StreamReader(objStream)
                ' Peek returns -1 at end of stream, which ends the scan for the section header.
                Do While objReader.Peek() > -1
                    s = objReader.ReadLine()
                    ' Only the bracketed header naming this section matches, ignoring case.
                    If String.Compare(Trim(s), "[" & strSection & "]", True) = 0 Then
                        ' At end of file ReadLine returns Nothing; InStr on Nothing gives 0, so
                        ' the key test fails quietly before the end check below stops the loop.
                        Do
                            s = objReader.ReadLine()
                            ' The key must match the text before the first "=", ignoring case; the value
                            ' is the text between the first and second "=", so "MDA=a=b" returns "a".
                            If InStr(1, s, "=") > 0 AndAlso String.Compare(Trim(Left(s, InStr(1, s, "=") - 1)), strKey, True) = 0 Then
                                strArr = Split(s, "=")

                                bFlgFound = True

                                Exit Do
                            End If
                            ' The search ends at end of file or at the next section header.
                            If s Is Nothing OrElse Left(LTrim(s), 1) = "[" Then
                                Exit Do
                            End If
                        Loop
                    End If
                    ' Stops the outer scan once the key is found, so later duplicate sections are
                    ' ignored.
                    If bFlgFound Then Exit Do
                Loop

                objReader.Close()
                objStream.Close()
            Catch ex As Exception

            End Try
            ' For the line "MDA=xyz", strArr is {"MDA", "xyz"} and "xyz" is returned.
            If bFlgFound AndAlso UBound(strArr) >= 1 Then
                GetValue = strArr(1)
            Else
                GetValue = ""
            End If

        End If

    End Function

    ''' <summary>
    ''' vntValue is converted implicitly to String. WritePrivateProfileString creates the section
    ''' and key if they are missing and replaces an existing value. Its result is ignored.
    ''' </summary>
    Public Sub WriteValue(ByVal strSection As String, ByVal strKey As String, ByVal vntValue As Object)

        Dim lResult As Long

        Dim strVal As String


        ' Assign the string expression that represents
        ' the value to be written to strVal.
        strVal = vntValue
        lResult = WritePrivateProfileString(strSection, _
           strKey, strVal, strIniFile)
    End Sub
    ''' <summary>
    ''' Returns a string array of "key=value" entries. The API separates entries in the buffer with
    ''' null characters, and lResult limits the split to the characters actually copied.
    ''' </summary>
    Public Function GetSection(ByVal strSection As String) As Object

        Dim lResult As Long

        Dim strBuffer As String

        ' Pad the string buffer to the desired size with
        ' spaces.
        strBuffer = Space(BufferSize)
        ' Copy each String from the INI file into strBuffer
        lResult = GetPrivateProfileSection(strSection, _
           strBuffer, BufferSize, strIniFile)

        ' lResult contains the number of characters copied
        GetSection = Split(Left(strBuffer, lResult), Chr(0))

    End Function

    Public Function GetSectionKeys(ByVal strSection As String) As Object

        Dim lResult As Long

        Dim strBuffer As String
        strBuffer = Space(BufferSize)
        ' Copy each string from the INI file into strBuffer
        lResult = GetPrivateProfileString(strSection, Nothing, _
           Nothing, strBuffer, BufferSize, strIniFile)

        GetSectionKeys = Split(Left(strBuffer, lResult), Chr(0))

    End Function


End Class

Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All the work happens during Load, and End terminates the process, so the form is never
    ''' shown.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmdDin, INIFILE, MDAWS As String
        Dim IniFil As clsIniFile
        ' Fewer than two arguments ends the program at once.
        If My.Application.CommandLineArgs.Count > 1 Then
            ' The second argument must equal this fixed string exactly, or the program ends.
            If (My.Application.CommandLineArgs.Item(1)) <> "mDA.1029" Then End
            cmdDin = My.Application.CommandLineArgs.Item(0)
        Else
            End
        End If
        IniFil = New clsIniFile
        ' The INI file lives in the executable's folder.
        INIFILE = Application.StartupPath & "\MDAsearch.ini"

        If Not IO.File.Exists(INIFILE) Then
            ' File.Create returns an open stream, and closing it releases the handle before the
            ' profile API writes to the file.
            IO.File.Create(INIFILE).Close()
        End If

        Dim objDIRDetails As New JALRIVIAService.emanagement.JALRIVIAService
        Dim objDINDetailsReply As Object
        objDINDetailsReply = objDIRDetails.JALRIVIAGetDirectorMasterData(cmdDin, "MDA  GetMasterDIRData")
        If IO.File.Exists(INIFILE) Then
            Dim FInfo As New IO.FileInfo(INIFILE)
            IniFil.INIFileName = INIFILE
            ' For an identifier 123 this writes MDA=<reply> under the section [DIN123].
            IniFil.WriteValue("DIN" & cmdDin, "MDA", objDINDetailsReply)
            IniFil = Nothing
        Else
            Dim SInfo As New IO.FileInfo(INIFILE)
            IniFil.INIFileName = INIFILE
            IniFil.WriteValue("DIN" & cmdDin, "MDA", objDINDetailsReply)
            IniFil = Nothing
        End If
        End
    End Sub
End Class
