' Maps a section string and a rate to a shorter code; for two of the pass-through codes, the
' result also depends on the year read from Glyear.
Option Strict Off
Option Explicit On

Imports ADODB
imports Microsoft.VisualBasic.FileIO
imports System.Security.Cryptography
imports System.Xml.XPath
imports System.Xml.Serialization

Partial Public Class clsMain
    
    Public Function ChkSecCode(ByVal TempSec As String, ByVal TempRate As Double) As String

        ' Any input not matched below keeps this default, so "112" with rate 15 returns "1A".
        ChkSecCode = "1A"

        If TempSec = "111A" Then
            ChkSecCode = "1A"
        ElseIf TempSec = "112" And TempRate = 20 Then
            ChkSecCode = "21"
        ElseIf TempSec = "112" And TempRate = 10 Then
            ChkSecCode = "22"
        ElseIf TempSec = "115BB" And TempRate = 30 Then
            ChkSecCode = "5BB"
        ElseIf TempSec = "115BBJ" And TempRate = 30 Then
            ChkSecCode = "5BBJ"
        ElseIf TempSec = "5BBD" And TempRate = 15 Then
            ChkSecCode = "5BBD"
        ElseIf TempSec = "115BBE" And TempRate = 30 Then
            ChkSecCode = "5BBE"
        ElseIf TempSec = "112A" And TempRate = 10 Then
            ChkSecCode = "2A"
        ElseIf TempSec = "DTAAOS" Or TempSec = "DTAA" Or TempSec = "DTAAOS" Or TempSec = "4A1" Or TempSec = "5A1b2" Or TempSec = "7A" Or TempSec = "5A1b1" Or TempSec = "5A1a" Then
            ChkSecCode = TempSec
            ' Glyear starting "2019" turns "DTAA" into "DTAAOS", while "2018" keeps "DTAA".
            If ChkSecCode = "DTAA" And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                ChkSecCode = "DTAAOS"
            End If

            If ChkSecCode = "5A1a" And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                ChkSecCode = "5A1ai"
            End If
        Else

        End If
    End Function


End Class
