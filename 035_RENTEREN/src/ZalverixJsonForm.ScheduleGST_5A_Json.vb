' Reads rows from the efile table for the current Glcode and writes them out as JSON fragments
' through WriteJSON, in the order the calls are made. GSTJSON builds a ScheduleGST object holding
' one GSTIN and turnover entry per matching row. Sch5AJSON builds a Schedule5A2014 object from the
' first TT5A row, with four income heads and a total. Each routine writes nothing when no row
' matches, and each ends its object with "},", so a further member must follow inside the
' enclosing object.
Imports System.Data.SqlClient
Imports ADODB
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    Private Sub GSTJSON()
        Dim rs3 As New ADODB.Recordset
        Dim flag As Boolean = True
        ' A client-side cursor makes RecordCount report the real row count, which the check below
        ' relies on.
        rs3.CursorLocation = CursorLocationEnum.adUseClient
        rs3.CursorLocation = CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes doubled so it fits inside the SQL literal. Rows
        ' with an empty txt1 are excluded, so no entry gets a blank GSTIN.
        rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'GSTR' and txt1 <> ''", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' When no row matches, the ScheduleGST key is left out entirely.
        If rs3.RecordCount > 0 Then
            rs3.MoveFirst()
            WriteJSON("""ScheduleGST"":")
            WriteJSON("{")
            WriteJSON("""TurnoverGrsRcptForGSTIN"":")
            WriteJSON("[")

            While Not rs3.EOF
                WriteJSON("{")
                WriteJSON("""GSTINNo"":" & """" & rs3.Fields("txt1").Value & "" & """" & ",")
                ' Appending "" turns a Null field into an empty string. Val then gives 0 for empty
                ' text and reads only the leading digits, so "1500abc" becomes 1500.
                WriteJSON("""AmtTurnGrossRcptGSTIN"":" & Val(rs3.Fields("txt2").Value & "") & "")

                ' The cursor moves on before the entry is closed, so EOF decides the separator.
                ' With three rows, the first two close with "}," and the last with "}".
                rs3.MoveNext()
                If rs3.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            End While

            WriteJSON("]")
            WriteJSON("},")
        End If
        rs3.Close()
        rs3 = Nothing

    End Sub

    Private Sub Sch5AJSON()
        Dim rs3 As New ADODB.Recordset
        rs3.CursorLocation = CursorLocationEnum.adUseClient
        ' This query has no txt1 filter, and only the first matching row is used even if several
        ' exist.
        rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'TT5A'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs3.RecordCount > 0 Then
            rs3.MoveFirst()
            WriteJSON("""Schedule5A2014"":")
            WriteJSON("{")
            WriteJSON("""NameOfSpouse"":" & """" & JsonText(rs3.Fields("txt1").Value & "") & """" & ",")
            WriteJSON("""PANOfSpouse"":" & """" & JsonText(rs3.Fields("txt2").Value & "") & """" & ",")

            ' Mid keeps only the first character, so "Yes" is written as "Y". An empty field is
            ' written as "".
            WriteJSON("""BooksSpouse44ABFlg"":" & """" & Mid(rs3.Fields("txt3").Value & "", 1, 1) & """" & ",")
            WriteJSON("""BooksSpouse92EFlg"":" & """" & Mid(rs3.Fields("txt4").Value & "", 1, 1) & """" & ",")

            WriteJSON("""HPHeadIncome"":")
            WriteJSON("{")
            ' Each head object has four numeric members, and only the last one has no trailing
            ' comma.
            WriteJSON("""IncRecvdUndHead"":" & Val(rs3.Fields("txt5").Value & "") & "" & ",")
            WriteJSON("""AmtApprndOfSpouse"":" & Val(rs3.Fields("txt6").Value & "") & "" & ",")
            WriteJSON("""AmtTDSDeducted"":" & Val(rs3.Fields("txt7").Value & "") & "" & ",")
            WriteJSON("""TDSApprndOfSpouse"":" & Val(rs3.Fields("txt8").Value & "") & "")
            WriteJSON("},")

            WriteJSON("""BusHeadIncome"":")
            WriteJSON("{")
            WriteJSON("""IncRecvdUndHead"":" & Val(rs3.Fields("txt9").Value & "") & "" & ",")
            WriteJSON("""AmtApprndOfSpouse"":" & Val(rs3.Fields("txt10").Value & "") & "" & ",")
            WriteJSON("""AmtTDSDeducted"":" & Val(rs3.Fields("txt11").Value & "") & "" & ",")
            WriteJSON("""TDSApprndOfSpouse"":" & Val(rs3.Fields("txt12").Value & "") & "")
            WriteJSON("},")

            WriteJSON("""CapGainHeadIncome"":")
            WriteJSON("{")
            WriteJSON("""IncRecvdUndHead"":" & Val(rs3.Fields("txt13").Value & "") & "" & ",")
            WriteJSON("""AmtApprndOfSpouse"":" & Val(rs3.Fields("txt14").Value & "") & "" & ",")
            WriteJSON("""AmtTDSDeducted"":" & Val(rs3.Fields("txt15").Value & "") & "" & ",")
            WriteJSON("""TDSApprndOfSpouse"":" & Val(rs3.Fields("txt16").Value & "") & "")
            WriteJSON("},")

            WriteJSON("""OtherSourcesHeadIncome"":")
            WriteJSON("{")
            WriteJSON("""IncRecvdUndHead"":" & Val(rs3.Fields("txt17").Value & "") & "" & ",")
            WriteJSON("""AmtApprndOfSpouse"":" & Val(rs3.Fields("txt18").Value & "") & "" & ",")
            WriteJSON("""AmtTDSDeducted"":" & Val(rs3.Fields("txt19").Value & "") & "" & ",")
            WriteJSON("""TDSApprndOfSpouse"":" & Val(rs3.Fields("txt20").Value & "") & "")
            WriteJSON("},")

            WriteJSON("""TotalHeadIncome"":")
            WriteJSON("{")
            ' The totals come from the new1 to new4 columns as stored; they are not summed from
            ' the heads above.
            WriteJSON("""IncRecvdUndHead"":" & Val(rs3.Fields("new1").Value & "") & "" & ",")
            WriteJSON("""AmtApprndOfSpouse"":" & Val(rs3.Fields("new2").Value & "") & "" & ",")
            WriteJSON("""AmtTDSDeducted"":" & Val(rs3.Fields("new3").Value & "") & "" & ",")
            WriteJSON("""TDSApprndOfSpouse"":" & Val(rs3.Fields("new4").Value & "") & "")
            ' TotalHeadIncome is the last member, so it closes without a comma.
            WriteJSON("}")

            WriteJSON("},")

        End If
        rs3.Close()
        rs3 = Nothing

    End Sub

End Class
