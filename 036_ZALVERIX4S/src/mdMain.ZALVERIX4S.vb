' The globals of the ITR-4S program beyond 029's mdMain (linked into this project).
Partial Module mdMain
    Public TCS_2015 As Double = 0
    Public GLSTatus As String = "01"
    Public GLSalary As Double = 0
    Public GLStatus1 As String = ""
End Module
