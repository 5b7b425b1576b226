Option Strict Off
Option Explicit On

Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub Schedule_UD()
        Dim RT As New JALRIVIATable
        Dim JSchedule As JObject = FITR.SelectToken("ZALVERIX3ScheduleUD")
        If JSchedule Is Nothing Then JSchedule = FITR.SelectToken("ScheduleUD")
        If Not JSchedule Is Nothing Then
            Dim jArr As JArray = JSchedule.SelectToken("ScheduleUD")
            If Not jArr Is Nothing Then
                For Each JItem As JToken In jArr
                    Dim AssYr As String = JItem.SelectToken("AssYr")
                    Dim AmtBFUD As String = JItem.SelectToken("AmtBFUD")
                    Dim SafeAssYr As String = Replace(AssYr, "'", "''")
                    Dim SafeAmtBFUD As String = Val(AmtBFUD).ToString(CultureInfo.InvariantCulture)
                    RT.OpenTable("Select * from Losses where code='" & GlCode & "' and Type=0 and Ass_Year='" & SafeAssYr & "'", dCompany)
                    If RT.Rows.Count = 0 Then
                        ExecuteSQL("Insert Into Losses (Code,Type,Ass_year,Return_date,H_loss,B_loss,S_loss,U_loss,C_loss,A_35,C_Loss1) VALUES ('" & GlCode & "',0,'" & SafeAssYr & "',NULL,0,0,0," & SafeAmtBFUD & ",0,0,0)", dCompany)
                    Else
                        ExecuteSQL("Update Losses Set U_Loss=" & SafeAmtBFUD & "  where code='" & GlCode & "' and Type=0 and Ass_Year='" & SafeAssYr & "'", dCompany)
                    End If
                Next
            End If
        End If

    End Sub
End Class
