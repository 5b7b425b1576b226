Imports System.Drawing.Printing
Imports Newtonsoft
Imports Newtonsoft.Json


Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub Create_DateWiseCashBankAc_New()

        Dim Rs As New JALRIVIATable, rs1 As New JALRIVIATable, rs2 As New JALRIVIATable
        Dim dt As Date
        Dim i As Integer, loop1 As Integer
        Dim dtf As String
        Dim dts As String
        Dim j As Integer
        Dim amt As Double, amtop As Double
        Dim dtstr As String
        Dim loop2 As Integer

        ExecuteSQL("delete FROM maacct_" & GlCode & " WHERE  code = '" & Trim(GlCode) & "' and  m_id NOT IN (SELECT DISTINCT       accountid " & vbTab & vbTab & "FROM trvchr_" & GlCode & " where code  = '" & Trim(GlCode) & "') AND Amount=0 AND Amount1=0", CnnSQL)
        ExecuteSQL("Delete from  AccDateWiseDetail Where Code ='" & GlCode & "'", CnnSQL)

        Rs.OpenTable(" SELECT M_id,Amount FROM maacct_" & GlCode & " WHERE Code='" & GlCode & "' and  (postype='Cash' OR Postype='Bank Accounts')  ", CnnSQL)

        If Rs.Rows.Count > 0 Then
            GLYear = GLAss_Yr
            For loop1 = 0 To Rs.Rows.Count - 1
                LblWorkProc.Text = "Updating Account Date Wise Detail (" & loop1 & "/" & Rs.Rows.Count - 1 & ")"
                LblWorkProc.Refresh()
                dt = "01-Apr-" & Mid(GLYear, 1, 4) - 1
                dtf = ""
                For i = 1 To DateDiff("d", dt, DateAdd("yyyy", 1, dt))
                    dts = Format(dt, "dd-MMM-yyyy")

                    dtf = dtf & "('" & GlCode & "'," & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & ",'" & dts & "') ,"
                    dt = DateAdd(DateInterval.Day, 1, dt)
                Next

                If dtf <> "" Then
                    dtf = Mid(dtf, 1, Len(dtf) - 1)
                    ExecuteSQL("Insert Into AccDateWiseDetail   (Code,AcID,Date1) VALUES  " & dtf & "", CnnSQL)
                End If
                dtf = ""
                ExecuteSQL("if exists (select * from INFORMATION_SCHEMA.TABLES where TABLE_NAME = 'Temp' AND TABLE_SCHEMA = 'dbo')   drop table dbo.Temp ", CnnSQL)

                rs1.OpenTable("Select * Into Temp from  (  SELECT   sum(amount) AS [Amt],Date1,Count(Date1) [dt] FROM trvchr_" & GlCode & " WHERE  Code ='" & GlCode & "' and AccountID =" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & " GROUP BY date1) a", CnnSQL)

                rs2.OpenTable("SELECT AccDateWiseDetail.Date1,Amt,dt   FROM AccDateWiseDetail   FULL OUTER JOIN temp  on AccDateWiseDetail.Date1 =temp.Date1 and  code = '" & Trim(GlCode) & "' Where  Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & "", CnnSQL)

                ExecuteSQL("Delete from  AccDateWiseDetail Where Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & ""), CnnSQL)

                If rs2.Rows.Count > 0 Then
                    For loop2 = 0 To rs2.Rows.Count - 1
                        dtstr = Format(rs2.Rows(loop2)("Date1"), "dd-MMM-yyyy")
                        dtf = dtf & "('" & GlCode & "'," & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & ",'" & dtstr & "'," & Val(rs2.Rows(loop2)("Amt").ToString() & "") & "," & Val(rs2.Rows(loop2)("Dt").ToString() & "") & " ) ,"
                    Next
                End If
                If dtf <> "" Then
                    dtf = Mid(dtf, 1, Len(dtf) - 1)

                    ExecuteSQL("Insert Into AccDateWiseDetail   (Code,AcID,Date1,AmtDr,DayTrans) VALUES " & dtf & "", CnnSQL)
                End If
                dtf = ""
                rs2.OpenTable("Select * from AccDateWiseDetail Where Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString()) & " Order by Date1", CnnSQL)
                If rs2.Rows.Count > 0 Then
                    amt = Val(Rs.Rows(loop1)("Amount").ToString() & "")
                    amtop = 0
                    For loop2 = 0 To rs2.Rows.Count - 1
                        amtop = amt + Val(rs2.Rows(loop2)("AmtDr").ToString() & "") - Val(rs2.Rows(loop2)("AmtCr").ToString() & "")
                        dtstr = Format(rs2.Rows(loop2)("Date1"), "dd-MMM-yyyy")

                        dtf = dtf & "Update AccDateWiseDetail Set AmtOp=" & amt & ", AmtClose=" & amtop & " Where  Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & "  and Date1='" & dtstr & "'" & vbNewLine
                        amt = amtop
                    Next
                    If dtf <> "" Then
                        dtf = Mid(dtf, 1, Len(dtf) - 1)

                        ExecuteSQL("" & dtf & "", CnnSQL)
                    End If
                    dtf = ""
                End If
            Next
        End If
        UpdateImpDataTime()
    End Sub
    Public Sub UpdateImpDataTime()
        Dim rs As New JALRIVIATable
        rs.OpenTable("Select * from U_Misc Where Code='" & GlCode & "' and T_Type='DATAIMP'", CnnSQL)
        If rs.Rows.Count = 0 Then
            ExecuteSQL("Insert Into U_Misc (Code,T_Type, M_D1,M_ID,M_F1,M_F2,M_Desc) VALUES ('" & GlCode & "','DATAIMP',GetDate(),DateDiff(mi,'01/01/2015',GetDate()),1,'TxtEXE','" & GLUpLoadedTDLVer & "')")
        Else
            ExecuteSQL("Update U_Misc Set M_Desc='" & GLUpLoadedTDLVer & "', M_D1=GetDate() ,M_ID=DateDiff(mi,'01/01/2015',GetDate()), M_F1=convert(Float,M_F1)+1, M_F2='TxtEXE' Where Code='" & GlCode & "' and T_Type='DATAIMP'")
        End If
    End Sub

    Public Sub Create_DateWiseCashBankAc()

        Dim Rs As New JALRIVIATable, rs1 As New JALRIVIATable, rs2 As New JALRIVIATable
        Dim dt As Date
        Dim i As Integer, loop1 As Integer
        Dim dtf As String
        Dim dts As String
        Dim j As Integer
        Dim amt As Double, amtop As Double
        Dim dtstr As String
        Dim loop2 As Integer

        ExecuteSQL("delete FROM maacct WHERE  code = '" & Trim(GlCode) & "' and  m_id NOT IN (SELECT DISTINCT       accountid " & vbTab & vbTab & "FROM trvchr where code  = '" & Trim(GlCode) & "') AND Amount=0 AND Amount1=0", CnnSQL)
        ExecuteSQL("Delete from  AccDateWiseDetail Where Code ='" & GlCode & "'", CnnSQL)

        Rs.OpenTable(" SELECT M_id,Amount FROM maacct WHERE Code='" & GlCode & "' and  pos IN ( SELECT pos FROM maacct22 WHERE  Code='" & GlCode & "' and (type='Cash' OR type='Bank Accounts'))  ", CnnSQL)

        If Rs.Rows.Count > 0 Then
            GLYear = GLAss_Yr
            For loop1 = 0 To Rs.Rows.Count - 1
                Button2.Text = "( " & loop1 & " / " & Rs.Rows.Count - 1 & " ) "
                Button2.Refresh()
                System.Windows.Forms.Application.DoEvents()
                dt = "01-Apr-" & Mid(GLYear, 1, 4) - 1
                For i = 1 To DateDiff("d", dt, DateAdd("yyyy", 1, dt))
                    dts = Format(dt, "dd-MMM-yyyy")
                    ExecuteSQL("Insert Into AccDateWiseDetail   (Code,AcID,Date1) VALUES ('" & GlCode & "'," & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & ",'" & dts & "')", CnnSQL)
                    dt = DateAdd(DateInterval.Day, 1, dt)
                Next

                ExecuteSQL("if exists (select * from INFORMATION_SCHEMA.TABLES where TABLE_NAME = 'Temp' AND TABLE_SCHEMA = 'dbo')   drop table dbo.Temp ", CnnSQL)

                rs1.OpenTable("Select * Into Temp from  (  SELECT   sum(amount) AS [Amt],Date1,Count(Date1) [dt] FROM trvchr WHERE  Code ='" & GlCode & "' and AccountID =" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & " GROUP BY date1) a", CnnSQL)

                rs2.OpenTable("SELECT AccDateWiseDetail.Date1,Amt,dt   FROM AccDateWiseDetail   FULL OUTER JOIN temp  on AccDateWiseDetail.Date1 =temp.Date1 and  code = '" & Trim(GlCode) & "' Where  Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & "", CnnSQL)

                ExecuteSQL("Delete from  AccDateWiseDetail Where Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & ""), CnnSQL)

                If rs2.Rows.Count > 0 Then
                    For loop2 = 0 To rs2.Rows.Count - 1
                        dtstr = Format(rs2.Rows(loop2)("Date1"), "dd-MMM-yyyy")
                        ExecuteSQL("Insert Into AccDateWiseDetail   (Code,AcID,Date1,AmtDr,DayTrans) VALUES ('" & GlCode & "'," & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & ",'" & dtstr & "'," & Val(rs2.Rows(loop2)("Amt").ToString() & "") & "," & Val(rs2.Rows(loop2)("Dt").ToString() & "") & " )", CnnSQL)

                    Next
                End If

                rs2.OpenTable("Select * from AccDateWiseDetail Where Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString()) & " Order by Date1", CnnSQL)
                If rs2.Rows.Count > 0 Then
                    amt = Val(Rs.Rows(loop1)("Amount").ToString() & "")
                    amtop = 0
                    For loop2 = 0 To rs2.Rows.Count - 1
                        amtop = amt + Val(rs2.Rows(loop2)("AmtDr").ToString() & "") - Val(rs2.Rows(loop2)("AmtCr").ToString() & "")
                        dtstr = Format(rs2.Rows(loop2)("Date1"), "dd-MMM-yyyy")

                        ExecuteSQL("Update AccDateWiseDetail Set AmtOp=" & amt & ", AmtClose=" & amtop & " Where  Code ='" & GlCode & "' and AcID=" & Val(Rs.Rows(loop1)("M_ID").ToString() & "") & "  and Date1='" & dtstr & "'", CnnSQL)
                        amt = amtop
                    Next
                End If
            Next
        End If
    End Sub
End Class
