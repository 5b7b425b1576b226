' Members the form's passes call that no other file holds.
Partial Public Class frmZALVERIX5

    ''' <summary>
    ''' The capital-gain passes put its result in date elements (DateofAcquist, DateofTransfer, …) from
    ''' efile text dates dd/mm/yyyy, which take yyyy-mm-dd: the text MdaDate gives. (009's JALRIVIADate
    ''' returns a Date for Access SQL, not this text.)
    ''' </summary>
    Private Function JalriviaDate(ByVal TempDate As String) As String
        Return MdaDate(TempDate)
    End Function

    ' FillMainForm2019 calls these for an updated return (ret_1.r_sec "21"), after PartA_GEN2 and
    ' before Verification, and then takes the _Update header pass, which accepts lines already
    ' prefixed ZALVERIXForm:. Nothing in the repo says what those blocks hold (no table, efile type
    ' or element name of an updated return is read anywhere, and the XML schemas end with AY 2020-21,
    ' before section 139(8A) returns): they append nothing.
    Private Sub FillUp_Ret1()
    End Sub

    Private Sub FillUp_Ret2()
    End Sub
End Class

Module mdZALVERIX5
    ' The return-filing section code (ret_1.r_sec) set by clsMain.PartA_GEN1_Details; declared as in
    ' 029_ZALVERIX1/src/mdMain.vb:54 (039's mdMain, which 040 shares, has none).
    Public TempRetFileSec As String = ""
End Module
