' Imports two Excel workbooks for the company in GlCode: the one named in TxtMaster fills DGV4 and
' the one in TxtPath fills DGV5, each read from row 14 of its first sheet. Before reading, the
' rows stored for GlCode are deleted from the account, setup and summary tables, so each run
' rebuilds that company's data. DGV5 names are matched against DGV4 to flag rows. The flagged DGV4
' rows are then written to Maacct, grouped under Maacct2 header rows named after the nearest
' unflagged DGV4 row above them.
Imports System.IO
Imports System.Deployment.Application
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub Fill_DGV4_DGV5_NewFarVision()

        'DGV4 PURCHASE ACCOUNT DATA FROM EXCEL 

        Dim grandtotal As Double

        ' Each workbook gets its own Excel instance, so each can be closed and quit in its own
        ' Finally block.
        Dim ExcelObj4 = CreateObject("Excel.Application")
        Dim ExcelObj5 = CreateObject("Excel.Application")
        Try
        ExcelObj4.Workbooks.Open(TxtMaster.Text)
        ExcelObj5.Workbooks.Open(TxtPath.Text)

        ' These deletes clear earlier imports for GlCode, so the inserts below start from empty
        ' tables rather than adding duplicates.
        ExecuteSQL("Delete from Maacct Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)
        ' The voucher table name is built from GlCode, so each company has its own table.
        ExecuteSQL("Delete from Trvchr" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from setup Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(GlCode) & "'", CnnSQL)
        ExecuteSQL("Delete from AccSmry where  code = '" & Trim(GlCode) & "'", CnnSQL)
        ExecuteSQL("Delete from U_Misc Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from U_GSTR2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from ProcessRSF Where Code='" & GlCode & "'", CnnSQL)

        SetDGV4()

        Dim ExcelWB4 = ExcelObj4.ActiveWorkbook
        Dim ExcelWS4 As Object = ExcelWB4.ActiveSheet
        Dim objworksheet4 As Object

        objworksheet4 = ExcelWB4.Worksheets.Item(1)

        Dim RowsCount4 As Double

        ' Data rows start at sheet row 14, and the rows above it are skipped; PB2's minimum
        ' matches this start.
        RowsCount4 = 14
        PB2.Maximum = objworksheet4.UsedRange.Rows.Count
        PB2.Minimum = 14
        PB2.Visible = True

        For rowcounter4 As Integer = RowsCount4 To objworksheet4.UsedRange.Rows.Count

            ' Blank first cells and the "Grand Total" line are left out of the grid.
            If Not IsNothing(objworksheet4.cells(rowcounter4, 1).value) And objworksheet4.cells(rowcounter4, 1).value <> "Grand Total" Then

                Dim dt1 As String

                dt1 = objworksheet4.cells(rowcounter4, 1).value
                ' Non-breaking spaces (Chr 160) are removed so the names compare equal to DGV5
                ' names during matching.
                dt1 = dt1.Replace(Chr(160), "")

                Dim objArr4(3) As String
                objArr4(0) = ""
                objArr4(1) = dt1
                objArr4(2) = objworksheet4.cells(rowcounter4, 2).value
                objArr4(3) = objworksheet4.cells(rowcounter4, 3).value

                DGV4.Rows.Add(objArr4)
            End If

            PB2.Step = PB2.Step + 1
            PB2.Value = rowcounter4
        Next
        Finally

        ' This runs even when reading fails, so the Excel process does not stay open.
        ExcelObj4.Application.Workbooks.Close()
        ExcelObj4.Quit()
        End Try

        ExcelObj4 = Nothing

        SetDGV5()

        'ACCOUNT DATA FROM EXCEL INTO DGV5

        Try

        ' Reads the workbook that was opened in ExcelObj5 before the first Try block.
        Dim ExcelWB5 = ExcelObj5.ActiveWorkbook
        Dim ExcelWS5 As Object = ExcelWB5.ActiveSheet
        Dim objworksheet5 As Object

        objworksheet5 = ExcelWB5.Worksheets.Item(1)


        For rowcounter5 As Integer = 14 To objworksheet5.UsedRange.Rows.Count
            If Not IsNothing(objworksheet5.cells(rowcounter5, 1).value) And objworksheet5.cells(rowcounter5, 1).value <> "Grand Total" Then

                Dim dt2 As String
                dt2 = objworksheet5.cells(rowcounter5, 1).value
                dt2 = dt2.Replace(Chr(160), "")
                Dim objArr5(3) As String
                objArr5(0) = ""
                objArr5(1) = dt2
                objArr5(2) = objworksheet5.cells(rowcounter5, 2).value
                objArr5(3) = objworksheet5.cells(rowcounter5, 3).value

                DGV5.Rows.Add(objArr5)

            End If
        Next
        Finally
        ExcelObj5.Application.Workbooks.Close()
        ExcelObj5.Quit()
        End Try

        ExcelObj5 = Nothing

        'MATCH PURCHASE ACCT WITH MIGO ACCOUNT NAME & IF MATCHED  PUT OK FALG IN DGV4

        For Idx As Integer = 0 To DGV5.Rows.Count - 1
            ' Names are compared trimmed and upper-cased, and Exit For flags only the first DGV4
            ' row with that name; a DGV4 row hit by several DGV5 rows keeps the cell 6 sum from
            ' the last one.
            For Idx1 As Integer = 0 To DGV4.Rows.Count - 1
                If UCase(Trim(DGV5.Rows(Idx).Cells(1).Value)) = UCase(Trim(DGV4.Rows(Idx1).Cells(1).Value)) Then

                    DGV4.Rows(Idx1).Cells(4).Value = "ok"
                    DGV4.Rows(Idx1).Cells(6).Value = Val(DGV5.Rows(Idx).Cells(2).Value & "") + Val(DGV5.Rows(Idx).Cells(3).Value & "")

                    Exit For
                End If
            Next
        Next


        Dim dtPurChq As JALRIVIATable
        dtPurChq = New JALRIVIATable
        Dim DtNew As JALRIVIATable
        DtNew = New JALRIVIATable

        Dim PCount As Double = 0

        ' POS values for new Maacct2 headers start at the current maximum plus one; after the
        ' deletes above, this is 1.
        DtNew.OpenTable("Select isnull(Max(POS),0) + 1  as [POS] from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        If DtNew.Rows.Count > 0 Then
            PCount = DtNew.Rows(0)("Pos")
        End If

        Dim Mcount As Double = 0

        ' M_Id for Maacct rows is numbered the same way, starting after the existing maximum.
        DtNew.OpenTable("Select isnull(Max(M_ID),0) + 1  as [Mid] from Maacct Where Code='" & GlCode & "'", CnnSQL)
        If DtNew.Rows.Count > 0 Then
            Mcount = DtNew.Rows(0)("Mid")
        End If


        PB3.Minimum = 0
        PB3.Maximum = DGV4.Rows.Count - 1
        PB3.Step = 1
        PB3.Visible = True

        For Idx As Integer = 0 To DGV4.Rows.Count - 1

            If DGV4.Rows(Idx).Cells(4).Value & "" <> "" Then 'MATCHED ENTRY

                ' grandtotal holds the index of the last unmatched row, which serves as this row's
                ' group header; until an unmatched row is seen, row 0 is used.
                DGV4.Rows(Idx).Cells(5).Value = DGV4.Rows(grandtotal).Cells(1).Value

                ' Looks up whether this header was already stored, which decides between adding a
                ' new POS and reusing its POS.
                dtPurChq.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & SqlText(DGV4.Rows(grandtotal).Cells(1).Value) & "'", CnnSQL)
                'MATCHED ENTRY NOT SAVED IN MAACCT2 SO SAVE & THEN SAVE IN MAACCT FILE 
                If dtPurChq.Rows.Count = 0 Then

                    'MATCHED ENTRY WITHOUT BROUGHT FORWARD 
                    ExecuteSQL("Insert Into Maacct2 (Name,POS,Code) VALUES ( '" & SqlText(DGV4.Rows(grandtotal).Cells(1).Value) & "'," & "" & PCount & "," & "'" & GlCode & "')", CnnSQL)
                    Dim Op As Double = 0
                    Dim Dr As Double = 0
                    Dim Cr As Double = 0

                    Op = Val(DGV4.Rows(Idx).Cells(2).Value & "")
                    Dr = Val(DGV4.Rows(Idx).Cells(3).Value & "") * -1

                    ' Cr is column 2 minus column 3 of the matched row.
                    Cr = Op + Dr

                    'EXECUTE SQL(SECOND QUERY OF MATCHED ENTRY ) AFTER FIRST QUERY OF MATCHED ENTRY 
                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,Amount) VALUES ( " & Mcount & "," & "'" & SqlText(DGV4.Rows(Idx).Cells(1).Value) & "'," & "" & PCount & "," & "'" & GlCode & "'," & "" & Cr & ")", CnnSQL)

                    ' A new header used PCount, so both counters move on; for example, header
                    ' "Purchases" gets POS 1, and its first item gets M_Id 1 with POS 1.
                    PCount = PCount + 1
                    Mcount = Mcount + 1
                Else
                    ' MATCHED ENTRY SAVED
                    Dim Op As Double = 0
                    Dim Dr As Double = 0
                    Dim Cr As Double = 0

                    Op = Val(DGV4.Rows(Idx).Cells(2).Value & "")
                    Dr = Val(DGV4.Rows(Idx).Cells(3).Value & "") * -1

                    ' Adding the negated value subtracts column 3, e.g. 500 and 200 give 300.
                    Cr = Op + Dr

                    'EXECUTE SQL(SECOND QUERY OF MATCHED ENTRY ) WITH BROUGHT FORWARD 
                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,Amount) VALUES ( " & Mcount & "," & "'" & SqlText(DGV4.Rows(Idx).Cells(1).Value) & "'," & "" & dtPurChq.Rows(0)("POS") & "," & "'" & GlCode & "'," & "" & Cr & ")", CnnSQL)
                    ' Only M_Id advances here, so a second item under "Purchases" gets M_Id 2 and
                    ' reuses POS 1.
                    Mcount = Mcount + 1
                End If

            Else
                ' Unmatched rows are not saved as items; they only set the header for the matched
                ' rows below them.
                grandtotal = Idx 'NOT MATCHED ENTRY
            End If

            PB3.Value = Idx

        Next
        DGV4.Visible = False

    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and doubling single quotes keeps names such
    ''' as O'Brien from ending the SQL literal.
    ''' </summary>
    Private Function SqlText(ByVal Value As Object) As String
        Return Replace(CStr(Value & ""), "'", "''")
    End Function

End Class
