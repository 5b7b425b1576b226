' Holds program-wide state: one ADODB connection exposed under two names, plus many public flags,
' totals and strings that other code reads and writes. Startup helpers build paths from the
' application's startup folder. GetGlDrive reads a drive root from Drive.txt, and GetGlCode then
' reads itax.net from that root, so GetGlDrive must run first. MdaDate turns a dd/mm/yy or
' dd/mm/yyyy string into yyyy-mm-dd.
Imports ADODB, Microsoft.VisualBasic
Module mdMain
    Public GLName, GLPAN, Glcode, GlYear As String
    ''' <summary>
    ''' Private, and set only by GetGlDrive, which always leaves it ending in a backslash.
    ''' </summary>
    Dim GlDrive As String
    Public con As New ADODB.Connection
    ' 033's clsMain files built here name the connection Connection2.
    Public ReadOnly Property Connection2 As ADODB.Connection
        Get
            ' Both names return the same object, so opening or closing it through either name
            ' affects the other.
            Return con
        End Get
    End Property
    ''' <summary>
    ''' GetDatabasePath sets this to the Data folder under the startup folder, with no trailing
    ''' backslash.
    ''' </summary>
    Public dataPath As String
    Public MainFlag As Boolean = False
    Public FLG_50 As Boolean = False
    Public FLG_NO_50 As Boolean = False
    Public GL80G As Boolean = False
    Public tempPan, TempPass, TempDOB, TempZALVERIX, TempYr As String
    Public TempFile, TempDSC, TempDSCFile, TempDSCPass, Temp44AB, Temp92e As String
    Public TotDirectExps2020 As Double = 0
    Public VAR_LTCG_BE As Double = 0
    Public VAR_LTCG_AF As Double = 0
    Public GL90 As Double = 0
    Public GL91 As Double = 0
    Public GLVDAP As Double = 0
    Public GLVDAPTax As Double = 0
    Public GLVDAC As Double = 0
    Public GLVDACTax As Double = 0
    Public GLRetSec As String = ""
    Public OTH464 As Double = 0
    Public LOTTInc, OnlineBBJInc As Double
    Public BBDAInc As String = ""
    Public GLOthInc As String = ""
    Public GLOthIncSp As String = ""
    Public GlRetType As String = ""
    Public GLExOth As Double = 0
    Public GLStatus As String = "01"
    Public GLManu As Boolean = False
    Public GLTOT6A As Double = 0
    Public GL80COld As Double = 0
    Public GlDEDTot1 As Double = 0
    Public Loss4 As String = ""
    Public Loss3 As String = ""
    Public Loss2 As String = ""
    Public Loss1 As String = ""
    Public GL80D As Double = 0
    Public GL80D_CAT As String = ""
    Public GL80U As String = ""
    Public GL80DD As String = ""
    Public GL80DDB As String = ""
    Public ITRNO As String = "ZALVERIX3"
    Public DedTot1 As Double = 0
    Public DedTot2 As Double = 0
    Public DedTot3 As Double = 0
    Public CFIG1 As Double = 0
    Public CFIG2 As Double = 0
    Public CFIG3 As Double = 0
    Public CFIG4 As Double = 0
    Public CFIG5 As Double = 0
    Public GLR_STATUS As String = "01"
    Public TDSONSAL_2015 As Double = 0
    Public TDSONSAL_2015_count As Double = 0
    Public TDSOTHSAL_2015 As Double = 0
    Public TDS3OTHSAL_2015 As Double = 0
    Public TAXPay_2015 As Double = 0
    Public TCS_2015 As Double = 0
    Public TempT3 As Boolean = False
    Public TempReturnType As String = "1"

    Public Sub GetDatabasePath()
        Dim tmpPath As String = Application.StartupPath
        ' The backslash is added only when it is missing, so "C:\App" and "C:\App\" both give
        ' "C:\App\Data".
        If (Right(tmpPath, 1) <> "\") Then tmpPath += "\"
        dataPath = tmpPath & "Data"
    End Sub
    Public Sub GetGlDrive()
        Dim tmp As String = Application.StartupPath
        If (Right(tmp, 1) <> "\") Then tmp += "\"
        tmp += "Drive.txt"
        Dim FF2 As New IO.FileInfo(tmp)
        Dim RS As IO.StreamReader
        Dim FS As IO.FileStream
        If FF2.Exists Then
            FS = New IO.FileStream(tmp, IO.FileMode.Open, IO.FileAccess.Read)
            RS = New IO.StreamReader(FS)
            ' Each line overwrites GlDrive, so only the last line of Drive.txt counts. A line of
            ' "D:" becomes "D:\" after the check below.
            Do While RS.Peek() > -1
                GlDrive = RS.ReadLine.ToString
            Loop
            RS.Close()
        Else
            ' Without Drive.txt the root is C:\, and itax.net is then looked for there.
            GlDrive = "C:\"
        End If
        If (Right(GlDrive, 1) <> "\") Then GlDrive += "\"
    End Sub
    Public Sub GetGlCode()
        Dim tmp As String = GlDrive + "itax.net"
        Dim FF1 As New IO.FileInfo(tmp)
        Dim RS As IO.StreamReader
        Dim FS As IO.FileStream
        If FF1.Exists Then
            FS = New IO.FileStream(tmp, IO.FileMode.Open, IO.FileAccess.Read)
            RS = New IO.StreamReader(FS)
            ' Glcode, GlYear and TempZALVERIX end up reflecting only the file's last line.
            Do While RS.Peek() > -1
                Glcode = RS.ReadLine.ToString
                ' The last seven characters of the code carry the year. Only their first four are
                ' read, so a year of 2017 or later selects ZALVERIX-3.
                GlYear = Right(Glcode, 7)
                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                    TempZALVERIX = "ZALVERIX-3"
                Else
                    TempZALVERIX = "ZALVERIX-4"
                End If
            Loop
            RS.Close()
        Else
            ' Without the file, GlYear and TempZALVERIX keep their earlier values.
            Glcode = ""
        End If
    End Sub
    Public Function MdaDate(ByVal TempDate As String) As String
        Dim TempYear As String = ""
        If TempDate = "" Then
            ' Empty input returns an empty string instead of a string of bare separators.
            MdaDate = ""
            Exit Function
        End If
        ' Mid from position 7 is everything after "dd/mm/". A length of 2 marks a two-digit year,
        ' and any other length is used as the year unchanged.
        If Len(Mid(TempDate, 7)) = 2 Then
            If Trim(Mid(TempDate, 7)) = "00" Then
                TempYear = "2000"
            ElseIf Val(Mid(TempDate, 7)) > 30 Then
                TempYear = "19" & Mid(TempDate, 7)
            ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                TempYear = "20" & Mid(TempDate, 7)
            End If
        Else
            TempYear = Mid(TempDate, 7)
        End If
        ' dd/mm/yyyy conversion
        MdaDate = TempYear + "-" + Mid(TempDate, 4, 2) + "-" + Mid(TempDate, 1, 2)
    End Function

End Module
