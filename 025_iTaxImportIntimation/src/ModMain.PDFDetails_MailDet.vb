' Reads intimation PDFs listed in MDA_STAT2 rows of Misc_Items for one section, writes what was
' read back into those rows, and puts a remark on the matching received-mail row (type M_Recd) in
' misc_items. FillPDFDetails1 and FillPDFDetails2 both follow the same path. Each queries dCompany
' for unprocessed rows, hands the file under Glserver\Intimations to a pdfread method, and cuts
' the file name from the linking column. It then passes that name and a built remark to
' FillMailDet2, which updates the M_Recd row on dBalance. Every string value spliced into SQL goes
' through SqlText first.
Option Strict Off
Option Explicit On
Imports ADODB
Imports pelsaVel
Imports System.Data.Odbc
Imports System.Runtime.InteropServices
Imports OpenPop.Pop3

Partial Module ModMain

    ''' <summary>
    ''' For each unprocessed row of section TempSec, reads the PDF with GetZALVERIX245 and uses the
    ''' refund values it returns. The caret-separated TempRefundFlag90 becomes the remark, and three
    ''' of the flags are stored back in the row.
    ''' </summary>
    Public Sub FillPDFDetails1(ByVal TempSec As String)
        Dim pdfread As New MDAPDFRead.MDAPDF
        Dim strSql As String
        Dim rsTempX As DataSet
        Dim TempFolder As String
        Dim TempFolder1 As String
        Dim PdfPassword As String
        Dim TempChal As String
        Dim TempOrg As String
        Dim TempRefundFlag90 As String
        Dim TempRefundFlag246 As String
        Dim TempRefundFlag234 As String
        Dim TempRefundAmt90 As String
        Dim TempRefundAmt246 As String
        Dim TempRefundAmt234 As String
        Dim TempAll As String
        Dim TempSrno As String
        Dim Splchar() As String
        Dim TempRD As String
        Dim TempIY() As String
        Dim TempIS() As String
        Dim TempIA() As String
        Dim TempAY() As String
        Dim TempAP() As String
        Dim KK As Integer
        Dim TempLinking As String
        Dim rsTemp As DataSet
        Dim StrTempSql As String
        Dim TempLink As String
        Dim i As Integer
        Dim cmdDBcompany As OdbcCommand
        Dim rsTempCompany As DataSet
        Dim Tempfilename As String
        Dim TempCellNo As String
        Dim TempMail As String
        Dim TempActualDate As String
        Dim TempSql As String
        Dim KK1 As Integer = 0

        ' Only rows whose add1 is still null are taken. The update at the end of each pass writes
        ' add1, so a row is not picked again on a later run unless the value written is itself
        ' null.
        StrTempSql = "Select * from Misc_Items where Type='MDA_STAT2' and name4 = '" & SqlText(TempSec) & "' and add1 is null"

        rsTemp = New DataSet
        Dim da As OdbcDataAdapter = New OdbcDataAdapter(StrTempSql, dCompany)
        rsTemp.Clear()
        rsTemp.Tables.Add("b")
        rsTemp.Tables("b").Rows.Clear()
        ' The table is added under the name "b" before Fill, so the adapter loads into that named
        ' table, which the rest of the method reads by name.
        da.Fill(rsTemp.Tables("b"))

        If rsTemp.Tables("b").Rows.Count > 0 Then
            For KK = 0 To rsTemp.Tables("b").Rows.Count - 1


                ' Every output is cleared for each row, so nothing read from the previous PDF can
                ' remain in these variables.
                PdfPassword = ""
                TempChal = ""
                TempFolder = ""
                TempFolder1 = ""
                TempRefundFlag90 = ""
                TempRefundFlag234 = ""
                TempRefundFlag246 = ""
                TempRefundAmt90 = ""
                TempRefundAmt234 = ""
                TempRefundAmt246 = ""
                TempOrg = ""
                TempAll = ""
                TempRD = ""
                TempCellNo = ""
                TempMail = ""
                TempActualDate = ""

                Dim TempNo As String
                ' The linking column is appended straight after "\Intimations", so a linking value
                ' of "\2023\ABC.pdf" gives Glserver & "\Intimations\2023\ABC.pdf". Appending ""
                ' turns a null column into an empty string.
                pdfread.GetZALVERIX245(Glserver & "\Intimations" & rsTemp.Tables("b").Rows(KK).Item("linking") & "", TempChal, TempOrg, PdfPassword, TempRefundFlag90, TempRefundFlag234, TempRefundFlag246, TempRefundAmt90, TempRefundAmt234, TempRefundAmt246, TempRD, TempCellNo, TempMail, TempActualDate, TempAll)
                Splchar = Split(TempAll, "^")
                TempIY = Split(TempRD, "^")
                TempIS = Split(TempRefundAmt90, "^")
                TempIA = Split(TempRefundAmt246, "^")
                TempAP = Split(TempRefundAmt234, "^")
                TempAY = Split(TempRefundFlag90, "^")


                i = 1
                TempLink = "" & rsTemp.Tables("b").Rows(KK).Item("linking")
                ' Moves i past each backslash in turn, so it ends just after the last one. For
                ' "\2023\ABC.pdf", i ends at 7 and the file name is "ABC.pdf". With no backslash,
                ' i stays 1 and the whole value is kept.
                Do While InStr(i, TempLink, "\", vbTextCompare) <> 0
                    i = InStr(i, TempLink, "\", vbTextCompare) + 1
                Loop
                ' This bare file name is what FillMailDet2 compares against name7+name8+name9 of
                ' the M_Recd rows.
                Tempfilename = Mid(TempLink, i)

                ' A remark is written only when the flag is not empty. For example, "2019^2020"
                ' becomes "Refund Adj. ag. Demand of AY 2019 & 2020".
                If TempRefundFlag90 <> "" Then
                    FillMailDet2(Tempfilename, "Refund Adj. ag. Demand of AY " & Replace(TempRefundFlag90, "^", " & "))
                End If

                ' Sets add1 from TempRefundFlag90, add2 from TempRefundFlag246, and both name5 and
                ' na3 from TempRefundFlag234. The row is found by its code within the same type
                ' and section, as in the select above.
                strSql = "update Misc_Items set add1 = '" & SqlText(TempRefundFlag90) & "" & "', add2 = '" & SqlText(TempRefundFlag246) & "" & "', name5 = '" & SqlText(TempRefundFlag234) & "" & "',na3 = '" & SqlText(TempRefundFlag234) & "" & "' where code = '" & SqlText(rsTemp.Tables("b").Rows(KK).Item("code") & "") & "' and Type='MDA_STAT2' and name4 = '" & SqlText(TempSec) & "'"
                cmdDBcompany = New OdbcCommand
                cmdDBcompany.Connection = dCompany
                cmdDBcompany.CommandText = strSql

                cmdDBcompany.ExecuteNonQuery()

            Next

        Else
            ' Both the empty-result path and the normal path remove table "b" before leaving.
            rsTemp.Tables.Remove("b")
            Exit Sub
        End If
        rsTemp.Tables.Remove("b")


    End Sub
    ''' <summary>
    ''' Same flow as FillPDFDetails1, but it reads with GetZALVERIX139, and only the returned
    ''' Tempreason is used for the remark and the update.
    ''' </summary>
    Public Sub FillPDFDetails2(ByVal TempSec As String)
        Dim pdfread As New MDAPDFRead.MDAPDF
        Dim strSql As String
        Dim rsTempX As DataSet
        Dim TempFolder As String
        Dim TempFolder1 As String
        Dim PdfPassword As String
        Dim TempChal As String
        Dim TempDN As String
        Dim TempOrg As String
        Dim TempRD As String
        Dim Splchar() As String
        Dim TempAll As String
        Dim TempSrno As String
        Dim TempLinking As String
        Dim rsTemp As DataSet
        Dim StrTempSql As String
        Dim TempLink As String
        Dim i As Integer
        Dim cmdDBcompany As OdbcCommand
        Dim rsTempCompany As DataSet
        Dim Tempfilename As String
        Dim TempCellNo As String
        Dim TempMail As String
        Dim TempActualDate As String
        Dim TempSql As String
        Dim KK As Integer
        Dim KK1 As Integer = 0
        Dim Tempreason As String

        StrTempSql = "Select * from Misc_Items where Type='MDA_STAT2' and name4 = '" & SqlText(TempSec) & "' and add1 is null"

        rsTemp = New DataSet
        Dim da As OdbcDataAdapter = New OdbcDataAdapter(StrTempSql, dCompany)
        rsTemp.Clear()
        rsTemp.Tables.Add("b")
        rsTemp.Tables("b").Rows.Clear()
        da.Fill(rsTemp.Tables("b"))

        If rsTemp.Tables("b").Rows.Count > 0 Then
            For KK = 0 To rsTemp.Tables("b").Rows.Count - 1

                PdfPassword = ""
                TempChal = ""
                TempFolder = ""
                TempFolder1 = ""
                TempRD = ""
                TempDN = ""
                TempOrg = ""
                TempAll = ""
                TempCellNo = ""
                TempMail = ""
                TempActualDate = ""

                Dim TempNo As String
                pdfread.GetZALVERIX139(Glserver & "\Intimations" & rsTemp.Tables("b").Rows(KK).Item("linking") & "", TempChal, TempDN, TempOrg, PdfPassword, TempRD, TempCellNo, TempMail, TempActualDate, TempAll, Tempreason)
                Splchar = Split(Tempreason, "^")

                ' Trims linking to the text after its last backslash, exactly as in
                ' FillPDFDetails1.
                i = 1
                TempLink = "" & rsTemp.Tables("b").Rows(KK).Item("linking")
                Do While InStr(i, TempLink, "\", vbTextCompare) <> 0
                    i = InStr(i, TempLink, "\", vbTextCompare) + 1
                Loop
                Tempfilename = Mid(TempLink, i)

                ' For example, a reason of "1^3" gives the remark "Defective due to Reason No. 1 &
                ' 3"; an empty reason skips the remark.
                If Tempreason <> "" Then
                    FillMailDet2(Tempfilename, "Defective due to Reason No. " & Replace(Tempreason, "^", " & "))
                End If


                ' Only add1 is written, holding the raw caret-separated reason; an empty reason
                ' stores an empty string.
                strSql = "update Misc_Items set add1 = '" & SqlText(Tempreason) & "" & "' where code = '" & SqlText(rsTemp.Tables("b").Rows(KK).Item("code") & "") & "' and Type='MDA_STAT2' and name4 = '" & SqlText(TempSec) & "'"
                cmdDBcompany = New OdbcCommand
                cmdDBcompany.Connection = dCompany
                cmdDBcompany.CommandText = strSql

                cmdDBcompany.ExecuteNonQuery()

            Next

        Else
            rsTemp.Tables.Remove("b")
            Exit Sub
        End If
        rsTemp.Tables.Remove("b")


    End Sub
    ''' <summary>
    ''' Finds the M_Recd rows whose stored attachment name equals TempAttachOld, or the same name
    ''' with .zip replaced by .pdf. It renames them to TempAttachNew and sets utn to tempPAN and
    ''' amt1 to TempCompany.
    ''' </summary>
    Private Sub FillMailDet(ByVal TempAttachOld As String, ByVal TempAttachNew As String, ByVal tempPAN As String, ByVal TempCompany As Double)
        Dim TempAttach1 As String
        ' With TempAttachOld "abc.zip", rows stored as either "abc.zip" or "abc.pdf" match.
        TempAttach1 = Replace(TempAttachOld, ".zip", ".pdf")
        Dim rsTemp As New JALRIVIATable
        With rsTemp
            .OpenTable("select * from misc_items where (name7+name8+name9='" & SqlText(TempAttachOld) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            If rsTemp.Rows.Count > 0 Then
                ' The new name is spread over three 50-character columns. A 120-character name
                ' fills name7 with characters 1-50, name8 with 51-100 and name9 with 101-120;
                ' anything past 150 characters is dropped, and Mid returns "" for a part that
                ' starts beyond the end.
                Dim TempName1 As String = Mid(TempAttachNew, 1, 50)
                Dim TempName2 As String = Mid(TempAttachNew, 51, 50)
                Dim TempName3 As String = Mid(TempAttachNew, 101, 50)
                ' syn is reset to 0 together with the other fields on every update made in this
                ' module.
                ExecuteSQL1("update misc_items set utn = '" & SqlText(tempPAN) & "',amt1 = " & TempCompany & ",name7='" & SqlText(TempName1) & "',name8='" & SqlText(TempName2) & "',name9 = '" & SqlText(TempName3) & "',syn=0 where (name7+name8+name9='" & SqlText(TempAttachOld) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets the remark, type and year on the M_Recd rows for TempAttach. The name is matched as
    ''' given and with .pdf replaced by .zip, the reverse of FillMailDet.
    ''' </summary>
    Private Sub FillMailDet1(ByVal TempAttach As String, ByVal tempType As String, ByVal TempYear As String, Optional ByVal TempRemark As String = "")
        Dim TempAttach1 As String
        TempAttach1 = Replace(TempAttach, ".pdf", ".zip")
        Dim rsTemp As New JALRIVIATable
        With rsTemp
            .OpenTable("select * from misc_items where (name7+name8+name9='" & SqlText(TempAttach) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            If rsTemp.Rows.Count > 0 Then

                ExecuteSQL1("update misc_items set name10 = '" & SqlText(TempRemark) & "', name5='" & SqlText(tempType) & "',name6 = '" & SqlText(TempYear) & "',syn=0 where (name7+name8+name9='" & SqlText(TempAttach) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Writes only the remark into name10 of the M_Recd rows matching the attachment name, trying
    ''' both the .pdf and the .zip form.
    ''' </summary>
    Private Sub FillMailDet2(ByVal TempAttach As String, Optional ByVal TempRemark As String = "")
        Dim TempAttach1 As String
        TempAttach1 = Replace(TempAttach, ".pdf", ".zip")
        Dim rsTemp As New JALRIVIATable
        With rsTemp
            .OpenTable("select * from misc_items where (name7+name8+name9='" & SqlText(TempAttach) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            ' The update runs only when the select with the same condition found at least one row.
            If rsTemp.Rows.Count > 0 Then

                ExecuteSQL1("update misc_items set name10 = '" & SqlText(TempRemark) & "',syn=0 where (name7+name8+name9='" & SqlText(TempAttach) & "' or name7+name8+name9='" & SqlText(TempAttach1) & "') and type = 'M_Recd'", dBalance)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Doubles each single quote so the value stays inside its quoted SQL literal: "O'Neil" becomes
    ''' "O''Neil".
    ''' </summary>
    Private Function SqlText(ByVal TempValue As String) As String
        Return Replace(TempValue, "'", "''")
    End Function
End Module
