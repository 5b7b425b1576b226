' The globals of the ITR-2 program beyond 029's mdMain (linked into this project).
Partial Module mdMain
    Public TDS3OTHSAL_2015 As Double = 0
    Public TempT3 As Boolean = False
    Public CFIG1, CFIG2, CFIG3, CFIG4, CFIG5 As Double
    Public Temp92e As String
    ' Set by PartA_GEN1_Details (from 033).
    Public GLStatus As String = "01"
    Public GLR_STATUS As String = "01"
    Public TempReturnType As String = "1"
End Module
