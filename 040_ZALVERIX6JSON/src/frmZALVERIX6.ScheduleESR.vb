' Writes the "ScheduleESR" JSON object for the current code. It reads the ESR rows of ret_DEP1
' through ADODB and passes text fragments to WriteJSON in order. Each recognised DESCR value
' becomes a section holding the three FIG columns, and those figures also build running totals.
' Sections 35_1_ii and 35_1_iia are filled with zeros when no row supplied them, two more sections
' are always zero, and TotUs35 carries the sums. The result relies on WriteJSON keeping call
' order, and the closing "}," means valid JSON needs another member written after this schedule.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    Public Sub ScheduleESR_JSON()
        ' These flags record whether a 35(1)(II) or 35(2A) row was written, so that the zero
        ' blocks after the loop are added only for sections still missing.
        Dim SSI234ApplExists As Boolean, SSC234ApplExists As Boolean
        Dim sCOLS As String
        Dim RS As Recordset


        SSI234ApplExists = False
        SSC234ApplExists = False

        sCOLS = ""
        RS = New Recordset
        ' A client-side cursor gives RecordCount a real count, which the empty check below depends
        ' on.
        RS.CursorLocation = CursorLocationEnum.adUseClient

        ' Running sums over every matched row, whatever its section, written later as TotUs35.
        Dim G3_fig1 As Double = 0
        Dim G3_fig2 As Double = 0
        Dim G3_fig3 As Double = 0


        ' Glcode is trimmed and its single quotes are doubled, so a code such as AB'1 becomes
        ' 'AB''1' and stays inside the SQL literal. SLNO sets the order in which the sections
        ' appear.
        RS.Open("select * from ret_DEP1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' AND D_TYPE='ESR' ORDER BY SLNO", mdMain.con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' With no ESR rows, the method closes the recordset and writes nothing, not even an empty
        ' ScheduleESR key.
        If RS.RecordCount = 0 Then
            RS.Close()
            Exit Sub
        End If

        RS.MoveFirst()

        WriteJSON("""ScheduleESR"":")
        WriteJSON("{")

        WriteJSON("""DeductionUs35"":")
        WriteJSON("{")
        Do While Not RS.EOF
            ' DESCR is trimmed and upper-cased, so "35(1)(i) " matches the first case. Appending
            ' "" turns a Null into an empty string. Rows with any other DESCR produce no output
            ' and add nothing to the totals.
            Select Case UCase(Trim(RS.Fields("DESCR").Value & ""))
                Case "35(1)(I)"
                    WriteJSON("""Section35_1_i"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    ' Val reads only the leading number and gives 0 for empty text, so "1200.50"
                    ' becomes 1200.5 and "1,200" becomes 1.
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    ' Each matched row adds to the totals. Two rows with the same DESCR write the
                    ' same key twice, and both are counted.
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    ' Every section ends with a comma. This works because the CCC, CCD and TotUs35
                    ' members are always written after the loop.
                    WriteJSON("},")

                Case "35(1)(II)"
                    ' Setting this flag stops the zero placeholder for Section35_1_ii from being
                    ' written after the loop.
                    SSI234ApplExists = True
                    WriteJSON("""Section35_1_ii"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

                Case "35(2A)"
                    ' This flag covers the Section35_1_iia key, which is the key the 35(2A) row is
                    ' written under here.
                    SSC234ApplExists = True
                    WriteJSON("""Section35_1_iia"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

                Case "35(1)(III)"
                    WriteJSON("""Section35_1_iii"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

                Case "35(1)(IV)"
                    WriteJSON("""Section35_1_iv"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

                Case "35(2AA)"
                    WriteJSON("""Section35_2AA"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

                Case "35(2AB)"
                    WriteJSON("""Section35_2AB"":")
                    WriteJSON("{")

                    WriteJSON("""DeductUs35"":")
                    WriteJSON("{")
                    WriteJSON("""AmtDebPL"":" & Val(RS.Fields("FIG_1").Value & "") & ",")
                    WriteJSON("""AmtUs35Allowable"":" & Val(RS.Fields("FIG_2").Value & "") & ",")
                    WriteJSON("""ExcessAmtOverDebPL"":" & Val(RS.Fields("FIG_3").Value & "") & "")
                    G3_fig1 = G3_fig1 + Val(RS.Fields("FIG_1").Value & "")
                    G3_fig2 = G3_fig2 + Val(RS.Fields("FIG_2").Value & "")
                    G3_fig3 = G3_fig3 + Val(RS.Fields("FIG_3").Value & "")
                    WriteJSON("}")
                    WriteJSON("},")

            End Select

            RS.MoveNext()
        Loop
        ' Runs only when no 35(1)(II) row was read, so Section35_1_ii is always present in the
        ' output.
        If Not SSI234ApplExists Then
            WriteJSON("""Section35_1_ii"":")
            WriteJSON("{")

            WriteJSON("""DeductUs35"":")
            WriteJSON("{")
            WriteJSON("""AmtDebPL"":0,")
            WriteJSON("""AmtUs35Allowable"":0,")
            WriteJSON("""ExcessAmtOverDebPL"":0")
            WriteJSON("}")
            WriteJSON("},")
        End If
        ' Runs only when no 35(2A) row was read, so the Section35_1_iia key is present either way.
        If Not SSC234ApplExists Then
            WriteJSON("""Section35_1_iia"":")
            WriteJSON("{")

            WriteJSON("""DeductUs35"":")
            WriteJSON("{")
            WriteJSON("""AmtDebPL"":0,")
            WriteJSON("""AmtUs35Allowable"":0,")
            WriteJSON("""ExcessAmtOverDebPL"":0")
            WriteJSON("}")
            WriteJSON("},")
        End If
        ' CCC and CCD are never taken from rows. They are always zero and never added to the
        ' totals.
        WriteJSON("""Section35_CCC"":")
        WriteJSON("{")

        WriteJSON("""DeductUs35"":")
        WriteJSON("{")
        WriteJSON("""AmtDebPL"":0,")
        WriteJSON("""AmtUs35Allowable"":0,")
        WriteJSON("""ExcessAmtOverDebPL"":0")
        WriteJSON("}")
        WriteJSON("},")

        WriteJSON("""Section35_CCD"":")
        WriteJSON("{")

        WriteJSON("""DeductUs35"":")
        WriteJSON("{")
        WriteJSON("""AmtDebPL"":0,")
        WriteJSON("""AmtUs35Allowable"":0,")
        WriteJSON("""ExcessAmtOverDebPL"":0")
        WriteJSON("}")
        WriteJSON("},")

        ' TotUs35 is the last member of DeductionUs35, so its closing brace has no comma.
        WriteJSON("""TotUs35"":")
        WriteJSON("{")

        WriteJSON("""DeductUs35"":")
        WriteJSON("{")
        ' The totals are Double values turned into text. For example, rows of 1000 and 250.5 give
        ' "AmtDebPL":1250.5.
        WriteJSON("""AmtDebPL"":" & G3_fig1 & ",")
        WriteJSON("""AmtUs35Allowable"":" & G3_fig2 & ",")
        WriteJSON("""ExcessAmtOverDebPL"":" & G3_fig3 & "")
        WriteJSON("}")
        WriteJSON("}")


        ' Closes DeductionUs35 and then ScheduleESR. The outer comma leaves room for the next
        ' schedule.
        WriteJSON("}")
        WriteJSON("},")
        ' The recordset is closed only on this path and on the early exit above.
        RS.Close()
    End Sub
End Class
