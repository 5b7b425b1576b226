''' <summary>
''' Holds the program-wide state that other code reads and writes: client and return details,
''' deduction totals, flags, file paths and the shared ADODB connection con. The setup routines
''' build paths from the application's startup folder. GetGlDrive must run before GetGlCode, because
''' GetGlCode looks for itax.net under GlDrive. MdaDate turns a day-month-year string into
''' year-month-day form.
''' </summary>
Module mdMain

    Public ClientPath As String
    Public GLPAN As String
    Public GLName As String
    Public Glcode As String
    Public GlYear As String

    Public GLRetType As String = ""
	Public GL80G As Boolean = False
	Public Gl80CCD1 As Double = 0
	Public Gl80CCD2 As Double = 0
    Public GLTOT6A As Double = 0
	Public GL80COld As Double = 0
    Public GLVIATOT As Double = 0
	Public GL80U As String = ""
	Public GL80DD As String = ""
	Public GL80DDB As String = ""
	Public GL80D_CAT As String = ""
	Public GL80D As Double = 0

    Public MainFlag As Boolean = False

    Public FLG_50 As Boolean = False
    Public FLG_NO_50 As Boolean = False

    Private GlDrive As String
    Public dataPath As String

    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String

    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String

    'DSC Details
    Public TempDSC As String
    Public TempDSCFile As String
    Public TempDSCPass As String
    Public Temp44AB As String

    'Dep 2015-16
    Public TDSONSAL_2015 As Double = 0
    Public TDSONSAL_2015_Count As Double = 0
    Public TDSOTHSAL_2015 As Double = 0
    Public TDSTOT As Boolean = False

    Public TAXPay_2015 As Double = 0

    Public TCS_2016 As Double = 0

    Public TempRetFileSec As String = ""


    ''' <summary>
    ''' New creates only the connection object; it still has to be opened before queries such as
    ''' those in GenBank_2015 run.
    ''' </summary>
    Public con As New ADODB.Connection

    Public Sub GetDatabasePath()
        Dim P As String

        P = Application.StartupPath

        If Right(P, 1) <> "\" Then
            P = P & "\"
        End If
        ' dataPath gets no trailing backslash, e.g. a startup folder of C:\App gives C:\App\Data.
        dataPath = P & "Data"
    End Sub

    Public Sub GetGlDrive()
        Dim Temp As String
        Dim fi As IO.FileInfo
        Dim FS As IO.FileStream
        Dim SR As IO.StreamReader

        Temp = Application.StartupPath
        If Right(Temp, 1) <> "\" Then
            Temp = Temp & "\"
        End If
        Temp = Temp & "Drive.txt"

        fi = New IO.FileInfo(Temp)

        If fi.Exists = True Then
            FS = New IO.FileStream(Temp, IO.FileMode.Open, IO.FileAccess.Read)
            SR = New IO.StreamReader(FS)

            ' Each line overwrites GlDrive, so the last line of Drive.txt wins.
            Do While SR.Peek > -1
                GlDrive = SR.ReadLine
            Loop
            SR.Close()
        Else
            ' Without Drive.txt the drive defaults to C:\.
            GlDrive = "C:\"
        End If

        If Right(GlDrive, 1) <> "\" Then
            GlDrive = GlDrive & "\"
        End If

    End Sub

    Public Sub GetGlCode()
        Dim Temp As String
        Dim fi As IO.FileInfo
        Dim FS As IO.FileStream
        Dim SR As IO.StreamReader

        Temp = GlDrive & "itax.net"

        fi = New IO.FileInfo(Temp)

        If fi.Exists = True Then
            FS = New IO.FileStream(Temp, IO.FileMode.Open, IO.FileAccess.Read)
            SR = New IO.StreamReader(FS)

            Do While SR.Peek > -1
                ' As with Drive.txt, the last line of itax.net becomes Glcode, and a missing file
                ' leaves it empty.
                Glcode = SR.ReadLine
            Loop
            SR.Close()
        Else
            Glcode = ""
        End If

    End Sub

    ''' <summary>
    ''' Expects the day at characters 1-2, the month at 4-5 and the year from character 7 on, e.g.
    ''' "05/03/98" gives "1998-03-05".
    ''' </summary>
    Public Function MdaDate(ByVal TempDate As String) As String
        Dim TempCh As String = ""
        Dim TempCh1 As String = ""
        If TempDate = "" Then
            Return ""
        End If

        ' A two-character year is widened: "00" becomes 2000, 31-99 become 19xx and 01-30 become
        ' 20xx, so "15" gives 2015. Any other two characters whose Val is 0 leave the year empty,
        ' and longer years pass through unchanged.
        If Len(Mid(TempDate, 7)) = 2 Then

            If Trim(Mid(TempDate, 7)) = "00" Then
                TempCh = "2000"
            ElseIf Val(Mid(TempDate, 7)) > 30 Then
                TempCh = "19" & Mid(TempDate, 7)
            ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                TempCh = "20" & Mid(TempDate, 7)
            End If
        Else
            TempCh = Mid(TempDate, 7)
        End If

        Return TempCh & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2)
    End Function

End Module
