' The globals of the ITR-2 program beyond 029's mdMain (linked into this project).
Partial Module mdMain
    Public TDS3OTHSAL_2015 As Double = 0
    Public TempT3 As Boolean = False
    Public CFIG1, CFIG2, CFIG3, CFIG4, CFIG5 As Double
    Public Temp92e As String
    ' 033's clsMain.PartA_GEN1.vb (PartA_GEN1_Details, built here) names the connection Connection2 and the
    ' return ITRNO.
    Public ReadOnly Property Connection2 As ADODB.Connection
        Get
            Return con
        End Get
    End Property
    Public Const ITRNO As String = "ZALVERIX2"
    ' Set by PartA_GEN1_Details.
    Public GLStatus As String = "01"
    Public GLR_STATUS As String = "01"
    Public TempReturnType As String = "1"
End Module
