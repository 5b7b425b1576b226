' Holds the module-wide state that the rest of the program reads and sets, including an ADODB
' connection and many tax totals and flags. It also provides helpers that locate files relative to
' the application. GetGlDrive has to run before GetGlCode, because GetGlCode builds its path from
' GlDrive. MdaDate turns a day-first date string into a year-month-day string.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ADODB


Module mdMain

    Public TempReturnType As String = "1"

    Public con As New ADODB.Connection
    Public GLPAN As String
    Public GLName As String

    Public Glcode As String
    Public GlYear As String
    ''' <summary>
    ''' GlDrive is private and set only by GetGlDrive, which always leaves it ending in a backslash.
    ''' </summary>
    Private GlDrive As String
    Public MainFlag As Boolean = False
    Public dataPath As String

    Public FLG_50 As Boolean = False
    Public FLG_NO_50 As Boolean = False

    Public OTH464 As Double = 0
    Public LOTTInc As Double = 0
    Public GL90 As Double = 0
    Public GL91 As Double = 0
    Public GLVDAP As Double = 0
    Public GLVDAPTax As Double = 0
    Public GLVDAC As Double = 0
    Public GLVDACTax As Double = 0

    Public VAR_LTCG_BE As Double = 0
    Public VAR_LTCG_AF As Double = 0
    Public GLR_STATUS As String = "01"

    Public GLOthInc As String = ""
    Public GLOthIncSp As String = ""
    Public BBDAInc As String = ""
    Public GLManu As Boolean = False
    Public GLRetType As String = ""
    Public Loss4 As String = ""
    Public Loss3 As String = ""
    Public Loss2 As String = ""
    Public Loss1 As String = ""

    Public GL80G As Double = 0
    Public GL80COld As Double = 0
    Public GLTOT6A As Double = 0
    Public TotDirectExps2020 As Double = 0


    Public DedTot1 As Double = 0
    Public DedTot2 As Double = 0
    Public DedTot3 As Double = 0

    Public TempNewCgain1 As Double = 0
    Public TempNewCgain2 As Double = 0
    Public CFIG1 As Double = 0
    Public CFIG2 As Double = 0
    Public CFIG3 As Double = 0
    Public CFIG4 As Double = 0
    Public CFIG5 As Double = 0

    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String
    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String

    Public TempDSC As String
    Public TempDSCFile As String
    Public TempDSCPass As String
    Public Temp44AB As String
    Public Temp92e As String


    Public GLSTATUS As Double = 0

    Public TDSOTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_2015 As Double = 0
    Public FlgTDS3OTHSAL_2015 As Boolean = False
    Public FlgTDS2OTHSAL_2016 As Boolean = False
    Public TAXPay_2015 As Double = 0
    Public TCS_2015 As Double = 0

    ''' <summary>
    ''' Adds a trailing backslash when the startup path lacks one, so "C:\App" becomes
    ''' "C:\App\Data".
    ''' </summary>
    Public Sub GetDatabasePath()
        Dim MPath As String
        MPath = System.Windows.Forms.Application.StartupPath
        If Right(MPath, 1) <> "\" Then MPath = MPath + "\"
        dataPath = MPath & "Data"
    End Sub

    ''' <summary>
    ''' Reads Drive.txt from the startup folder. Every line overwrites GlDrive, so the last line
    ''' wins, and a missing file gives "C:\".
    ''' </summary>
    Public Sub GetGlDrive()
        Dim mdatapath As String
        mdatapath = System.Windows.Forms.Application.StartupPath
        If Right(mdatapath, 1) <> "\" Then mdatapath = mdatapath + "\"
        mdatapath = mdatapath & "Drive.txt"
    
        Dim FSO As New System.IO.FileInfo(mdatapath)
        If FSO.Exists = True Then
            Dim fs As New FileStream(mdatapath, FileMode.Open, FileAccess.Read)
            Dim sread As New StreamReader((fs))
            Do While sread.Peek > -1
                GlDrive = sread.ReadLine
            Loop
            sread.Close()

        Else
            GlDrive = "C:\"
        
        End If

        ' A value such as "D:" becomes "D:\" here. If Drive.txt exists but is empty, GlDrive is
        ' still unset, and "\" is the result.
        If Right(GlDrive, 1) <> "\" Then GlDrive = GlDrive & "\"
    End Sub

    ''' <summary>
    ''' The last line of itax.net on GlDrive becomes Glcode, and a missing file sets it to "". An
    ''' empty file leaves Glcode unchanged.
    ''' </summary>
    Public Sub GetGlCode()
        Dim fpath As String
        fpath = GlDrive + "itax.net"
        Dim FSO As New System.IO.FileInfo(fpath)
        If FSO.Exists = True Then


            Dim fs As New FileStream(fpath, FileMode.Open, FileAccess.Read)
            Dim sread As New StreamReader((fs))
            Do While sread.Peek > -1
                Glcode = sread.ReadLine
            Loop

            sread.Close()

        Else

            Glcode = ""
        
        End If
    End Sub

    ''' <summary>
    ''' Expects day and month in characters 1–2 and 4–5, and the year from character 7 on.
    ''' "15/08/95" gives "1995-08-15", and "01/01/2019" gives "2019-01-01".
    ''' </summary>
    Function MdaDate(ByVal TempDate As String) As String
        Dim TDate As String
        TDate = ""
        If TempDate = "" Then
            MdaDate = ""
            Exit Function
        Else
            ' For a two-digit year, "00" maps to 2000, 31–99 to the 1900s, and 01–30 to the 2000s,
            ' so "12" gives "2012". Two non-digit characters leave the year empty.
            If Len(Mid(TempDate, 7)) = 2 Then
                If Trim(Mid(TempDate, 7)) = "00" Then
                    TDate = "2000"
                ElseIf Val(Mid(TempDate, 7)) > 30 Then
                    TDate = "19" + Mid(TempDate, 7)
                ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                    TDate = "20" + Mid(TempDate, 7)
                End If
            Else
                ' Any other length of year text, such as four digits, is used exactly as given.
                TDate = Mid(TempDate, 7)
            End If
            MdaDate = TDate + "-" + Mid(TempDate, 4, 2) + "-" + Mid(TempDate, 1, 2)
        End If
    End Function

End Module
