' Holds application-wide state in public fields and resolves file locations from the startup
' folder. GetDatabasePath builds the Data folder path. GetGlDrive reads a drive root from
' Drive.txt beside the executable, falling back to C:\. GetGlCode then reads itax.net from that
' root, so GetGlDrive must run first. MdaDate turns a day-first date string into year-month-day
' form.
Imports System
Imports System.io

Module mdMain
    Public GLPAN As String
    Public GLName As String
    Public Glcode As String
    Public Glyear As String
    ''' <summary>
    ''' Private to the module: GetGlDrive sets it and GetGlCode reads it, relying on its trailing
    ''' backslash.
    ''' </summary>
    Dim GlDrive As String
    Public dataPath As String
    Public Connection2 As New ADODB.Connection
    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String
    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String
    Public TempDSC As String
    Public TempDSCFile As String
    Public TempDSCPass As String
    Public TempReturnType As String = "1"
    Public VAR_LTCG_BE As Double = 0
    Public VAR_LTCG_AF As Double = 0
    Public GL90 As Double = 0, GL91 As Double = 0, GLVDAP As Double = 0, GLVDAPTax As Double = 0, GLVDAC As Double = 0, GLVDACTax As Double = 0
    Public GL80G As Boolean = False
    Public MainFlag As Boolean = False
    Public OTH464 As Double = 0
    Public BBDAInc As Double = 0
    Public GLExOth As Double = 0
    Public LOTTInc As Double = 0
    Public OnlineBBJInc As Double = 0
    Public GLOthInc As String = ""
    Public GLOthIncSP As String = ""
    Public GlRetType As String = ""
    Public GLStatus As String = "01"
    Public GLTOT6A As Double = 0
    Public GL80COld As Double = 0
    Public GL80D_CAT As String = ""
    Public GL80U As String = ""
    Public GL80DD As String = ""
    Public GL80DDB As String = ""
    Public GL80D As Double = 0
    Public ITRNO As String = "ZALVERIX2"
    Public CFIG1 As Double = 0
    Public CFIG2 As Double = 0
    Public CFIG3 As Double = 0
    Public CFIG4 As Double = 0
    Public CFIG5 As Double = 0
    Public GLR_STATUS As String = "01"
    Public TDSONSAL_2015 As Double = 0
    Public TDSONSAL_2015_Count As Double = 0
    Public TDSOTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_Count As Double = 0
    Public TAXPay_2015 As Double = 0
    Public TCS_2015 As Double = 0
    Public Temp44AB As String
    Public Sub GetDatabasePath()
        Dim myFinalPath As String

        myFinalPath = Application.StartupPath
        ' Appending the separator only when missing keeps a startup path that already ends in a
        ' backslash, such as a drive root, from getting a doubled separator.
        If Not Right$(myFinalPath, 1) = "\" Then myFinalPath = myFinalPath & "\"
        myFinalPath = myFinalPath & "Data"

        dataPath = myFinalPath
    End Sub
    Public Sub GetGlDrive()
        Dim myFinalPath As String
        Dim myFileInfo As FileInfo
        Dim myFileStream As FileStream
        Dim myReader As StreamReader

        myFinalPath = Application.StartupPath
        If Not Right$(myFinalPath, 1) = "\" Then myFinalPath = myFinalPath & "\"
        myFinalPath = myFinalPath & "Drive.txt"

        myFileInfo = New FileInfo(myFinalPath)
        If myFileInfo.Exists Then
            'Create a new stream to read from a file
            myFileStream = New FileStream(myFinalPath, FileMode.Open, FileAccess.Read)
            myReader = New StreamReader(myFileStream)
            ' Every line overwrites GlDrive, so the last line of Drive.txt wins. An existing but
            ' empty file leaves GlDrive unchanged; if it was never set, the check below turns it
            ' into a lone backslash.
            Do Until myReader.Peek() = -1
                GlDrive = myReader.ReadLine
            Loop
            myReader.Close()
        Else
            GlDrive = "C:\"
        End If
        If Not Right$(GlDrive, 1) = "\" Then
            GlDrive = GlDrive & "\"
        End If
    End Sub
    Public Sub GetGlCode()
        Dim myFinalPath As String
        Dim myFileInfo As FileInfo
        Dim myFileStream As FileStream
        Dim myReader As StreamReader

        ' If GetGlDrive has not run, GlDrive is Nothing and this becomes the relative name
        ' itax.net, resolved against the current directory.
        myFinalPath = GlDrive & "itax.net"

        myFileInfo = New FileInfo(myFinalPath)
        If myFileInfo.Exists Then
            'Create a new stream to read from a file
            myFileStream = New FileStream(myFinalPath, FileMode.Open, FileAccess.Read)
            myReader = New StreamReader(myFileStream)
            ' Each line overwrites Glcode and TempZALVERIX, so only the last line of the file counts.
            Do Until myReader.Peek() = -1
                Glcode = myReader.ReadLine
                ' The year is the first four characters of the code's last seven; if they begin
                ' 2018, Val gives 2018 and ZALVERIX-2 is chosen, while 2016 gives ZALVERIX-3.
                Glyear = Right$(Glcode, 7)
                If Val(Mid$(Glyear, 1, 4)) >= 2017 Then
                    TempZALVERIX = "ZALVERIX-2"
                Else
                    TempZALVERIX = "ZALVERIX-3"
                End If
            Loop
            myReader.Close()
        Else
            ' With no file, Glyear and TempZALVERIX keep whatever they held before.
            Glcode = ""
        End If
    End Sub
    ''' <summary>
    ''' Expects the day at characters 1-2, the month at 4-5 and the year from character 7 onward.
    ''' The separators at positions 3 and 6 are dropped, so any separator character works.
    ''' </summary>
    Public Function MdaDate(TempDate As String) As String
        Dim DateString As String = ""
        If TempDate = "" Then
            Return ""
        End If
        ' A two-character year is widened: 00 gives 2000, 31 to 99 give 19xx, and 01 to 30 give
        ' 20xx. For example, 05/11/45 becomes 1945-11-05 and 05/11/07 becomes 2007-11-05. A longer
        ' year such as 05/11/2022 passes through as 2022-11-05.
        If Len(Mid(TempDate, 7)) = 2 Then
            If Trim(Mid(TempDate, 7)) = "00" Then
                DateString = "2000"
            Else
                If Val(Mid(TempDate, 7)) > 30 Then
                    DateString = "19" & Mid(TempDate, 7)
                ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                    DateString = "20" & Mid(TempDate, 7)
                End If
            End If
        Else
            DateString = Mid(TempDate, 7)
        End If
        Return DateString & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2)
    End Function
End Module
