' Turns rows of the efile table for the current Glcode into JSON text passed piece by piece to
' WriteJSON. SCHPTIJSON copies stored key, value, prefix and suffix fragments in order, while
' SAL_Allow_JSON builds the AllwncExemptUs10 object from salary allowance rows. Both read the
' shared Glcode and Connection2, so those must be set before either is called.
Imports Microsoft.VisualBasic.FileIO
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    Private Sub SCHPTIJSON()
        Dim tmOth As String
        Dim rtemp As New ADODB.Recordset
        rtemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a quote in Glcode from ending the SQL string; ordering by
        ' val(num1) sorts numerically, so row 10 follows row 9.
        rtemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHPTIJSON' order by val(num1)", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        If rtemp.RecordCount > 0 Then
            rtemp.MoveFirst()
            Do While Not rtemp.EOF
                ' A txt3 of "V" passes txt4 through Val, so "12abc" becomes 12; any other type
                ' keeps the text as stored.
                tmOth = IIf(rtemp.Fields.Item("txt3").Value.ToString() & "" = "V", Val(rtemp.Fields.Item("txt4").Value.ToString() & ""), rtemp.Fields.Item("txt4").Value.ToString() & "")
                If rtemp.Fields.Item("txt1").Value.ToString() & "" <> "" Then
                    ' txt2 goes before the value and txt5 after it. With txt1 "A", txt3 "T", txt4
                    ' "x" and txt5 ",", this writes "A":"x",.
                    WriteJSON("""" & rtemp.Fields.Item("txt1").Value.ToString() & """:" & rtemp.Fields.Item("txt2").Value.ToString() & "" & IIf(rtemp.Fields.Item("txt3").Value.ToString() & "" = "T", """"c, "") & tmOth & "" & IIf(rtemp.Fields.Item("txt3").Value.ToString() & "" = "T", """"c, "") & rtemp.Fields.Item("txt5").Value.ToString() & "")
                Else
                    ' With no key, only txt2 and txt5 are written, which lets a row hold
                    ' structural text such as braces.
                    WriteJSON(rtemp.Fields.Item("txt2").Value.ToString() & rtemp.Fields.Item("txt5").Value.ToString() & "")
                End If
                rtemp.MoveNext()
            Loop
        End If
        rtemp.Close()
        rtemp = Nothing
    End Sub
    Private Sub SAL_Allow_JSON(Optional TempNewRegime As Boolean = False)
        Dim rsTmp As New ADODB.Recordset
        Dim dblTotalAmount As Double = 0
        rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Val of the first four characters of Glyear turns "2023-24" into 2023. From that year on,
        ' rows are grouped by txt1 with txt3 summed and TXT2 fixed to 'OTH'.
        If Val(Mid(Glyear, 1, 4)) >= 2023 Then
            rsTmp.Open("select 'OTH' as [TXT2],sum(val(txt3)) as [TXT3],txt1 from efile where txt4<>'Exempt' and (txt5='MAllow' or  txt1='10(10B)' or  txt1='10(10)' or  txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' or txt2 = 'Accretion in Provident Fund' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018' group by txt1", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Else
            rsTmp.Open("select * from efile where txt4<>'Exempt' and (txt5='MAllow' or  txt1='10(10B)' or  txt1='10(10)' or  txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' or txt2 = 'Accretion in Provident Fund' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        End If
        ' Nothing is written when no rows match, so the AllwncExemptUs10 key is left out entirely.
        If rsTmp.RecordCount > 0 Then
            WriteJSON("""AllwncExemptUs10"":")
            WriteJSON("{")
            WriteJSON("""AllwncExemptUs10Dtls"":")
            WriteJSON("[")
            Do While Not rsTmp.EOF
                WriteJSON("{")
                If TempNewRegime = True Then
                    ' Section codes are rewritten to their sub-clause forms, with 10(14) getting
                    ' the 115BAC suffix under the new regime.
                    WriteJSON("""SalNatureDesc"":""" & Replace(Replace((rsTmp.Fields.Item("txt1").Value), "10(10B)", "10(10B)(i)"), "10(14)", "10(14)(i)(115BAC)") & """,")
                Else
                    WriteJSON("""SalNatureDesc"":""" & Replace(Replace((rsTmp.Fields.Item("txt1").Value), "10(10B)", "10(10B)(i)"), "10(14)", "10(14)(i)") & """,")
                End If
                If rsTmp.Fields.Item("txt1").Value = "OTH" Then WriteJSON("""SalOthNatOfInc"":""" & JsonText(rsTmp.Fields.Item("txt2").Value & "") & """" & ",")
                WriteJSON("""SalOthAmount"":" & rsTmp.Fields.Item("txt3").Value)
                rsTmp.MoveNext()
                ' Checking EOF after MoveNext leaves the last array element without a trailing
                ' comma.
                If rsTmp.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("]")
            ' The trailing comma expects another key to follow this object.
            WriteJSON("},")
        End If
        rsTmp.Close()
    End Sub
End Class
