' Holds program-wide state in public module fields (the database connection, Glcode, GlYear, GLPAN
' and many flags and amounts) together with helpers that fill some of it. GetGlDrive must run
' before GetGlCode, because the code file is looked up on the drive it sets. Glcode then selects
' the client's rows in queries such as the bank one. MdaDate turns day-month-year text into
' year-month-day form.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO


Module mdMain
    ''' <summary>
    ''' A single shared ADO connection, used by the form's queries such as GenBank_2015.
    ''' </summary>
    Public con As New ADODB.Connection
    Public MainFlag As Boolean = False
    Public GLStatus As Double
    Public GLPAN As String
    Public Glcode As String
    ''' <summary>
    ''' frmZALVERIX7 reads the first four characters as a year number in its year checks.
    ''' </summary>
    Public GlYear As String
    ''' <summary>
    ''' Private, so it is only set by GetGlDrive and read by GetGlCode.
    ''' </summary>
    Private GlDrive As String
    Public dataPath As String
    '24/07/2010
    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String
    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String
    Public TempDSC As String
    'Added on 28-06-2012
    Public TempDSCFile As String  '25/06/2012
    Public TempDSCPass As String  '25/06/2012
    Public Temp44AB As String
    Public Temp92e As String

    'Added on 9-04-09
    Public TempRetSec As String = ""

    'checking md-Main to make padding of it'
    Public OTH464 As Double = 0
    Public LOTTInc As Double = 0
    Public GLOthInc As String = ""  'Used for padding in Sec 115 in Tax Suffer...

    '*****************************************************
    'Added on 9-03-09
    'Code Added for OTH Information Tab of Sec 115 -1
    'OTH Form Form Sec 115
    'Added on 17-03-2009
    'When User wants to refuse XML to be Generated
    'Refuse XML when ZALVERIX-1 returning status 13
    Public RefuseXML As Boolean = False
    '***************************************************

    Public GLRetType As String = ""
    Public GLSEC As String = "" ' joined from 042 (ComputeZALVERIX_2014-2015.vb:348/351), used by its JSON writer
    Public GLName As String = ""
    Public GLTI2018 As Double = 0
    Public GLSec12 As Boolean = False
    Public GLPGBP As Boolean = False
    Public FLG_50 As Boolean = False
    Public FLG_NO_50 As Boolean = False
    Public TempNewCgain1 As Double = 0
    Public TempNewCgain2 As Double = 0
    Public TDSOTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_2015 As Double = 0
    Public TAXPay_2015 As Double = 0
    Public TCS_2015 As Double = 0

    'Get database path
    Public Sub GetDatabasePath()
        Dim SupPath As String
        SupPath = System.Windows.Forms.Application.StartupPath

        ' Adds a separator only when missing, so the result is the startup folder followed by
        ' \Data.
        If Right$(SupPath, 1) <> "\" Then
            SupPath = SupPath & "\"
        End If

        dataPath = SupPath & "Data"
    End Sub


    'Get Gldrive

    Public Sub GetGlDrive()

        Dim SupPath As String
        SupPath = System.Windows.Forms.Application.StartupPath

        If Right$(SupPath, 1) <> "\" Then
            SupPath = SupPath & "\"
        End If

        SupPath = SupPath & "Drive.txt"

        Dim fi As New FileInfo(SupPath)

        If fi.Exists Then

            Dim fs As New FileStream(SupPath, FileMode.Open, FileAccess.Read)
            Dim sr As New StreamReader(fs)


            ' Each line overwrites GlDrive, so the last line of Drive.txt wins; an empty file
            ' leaves the previous value.
            Do While sr.Peek > -1

                GlDrive = sr.ReadLine()

            Loop

            sr.Close()

        Else
            ' Without Drive.txt the drive defaults to C:\.
            GlDrive = "C:\"

        End If

        ' Adds a trailing backslash so GetGlCode can append a file name directly; "D:" becomes
        ' "D:\".
        If Right$(GlDrive, 1) <> "\" Then
            GlDrive = GlDrive & "\"
        End If

    End Sub

    'Get GLCode
    Public Sub GetGlCode()
        Dim SupPath As String
        SupPath = GlDrive & "itax.net"

        Dim fi As New FileInfo(SupPath)

        If fi.Exists Then

            Dim fs As New FileStream(SupPath, FileMode.Open, FileAccess.Read)
            Dim sr As New StreamReader(fs)


            ' As with the drive file, the last line becomes Glcode; a missing file gives an empty
            ' code.
            Do While sr.Peek > -1

                Glcode = sr.ReadLine()

            Loop

            sr.Close()

        Else
            Glcode = ""

        End If

    End Sub


    ''' <summary>
    ''' Reads the day from positions 1-2, the month from 4-5 and the year from position 7 on,
    ''' ignoring the separator characters, and returns year-month-day joined by hyphens; empty input
    ''' returns empty.
    ''' </summary>
    Public Function MdaDate(ByVal TempDate As String) As String
        Dim AAYYR As String
        Dim MAA() As String

        AAYYR = ""


        If TempDate = "" Then
            MdaDate = ""
        Else
            ' Two-digit years pivot at 30: "00" gives 2000, 31-99 give 19xx and 01-30 give 20xx,
            ' so "15/08/97" gives "1997-08-15" and "05/03/12" gives "2012-03-05". A two-character
            ' year that Val reads as 0 but is not "00" leaves the year empty.
            If Len(Mid(TempDate, 7)) = 2 Then
                If Trim(Mid(TempDate, 7)) = "00" Then
                    AAYYR = "2000"
                ElseIf Val(Mid(TempDate, 7)) > 30 Then
                    AAYYR = "19" & Mid(TempDate, 7)
                ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                    AAYYR = "20" & Mid(TempDate, 7)
                End If
            Else
                ' Any other length is copied as is, so "05/03/2012" gives "2012-03-05".
                AAYYR = Mid(TempDate, 7)
            End If

            ReDim MAA(4)

            MAA(0) = AAYYR
            MAA(1) = "-"
            MAA(2) = Mid(TempDate, 4, 2)
            MAA(3) = "-"
            MAA(4) = Mid(TempDate, 1, 2)

            MdaDate = MAA(0) & MAA(1) & MAA(2) & MAA(3) & MAA(4)
        End If


    End Function

End Module
