' Appends sections of an XML return to a companion file whose name is ClientPath with "_Dup"
' added, taking the values from the ret_Dep1 and ret_taxes tables through the shared ADODB
' connection con. Each method filters rows by the trimmed Glcode, doubling single quotes before
' placing it in the SQL text. Each method opens its own append-mode writer and closes it before
' returning, so the order in which callers run these methods sets the element order in the file.
' Tag choices branch on the first four characters of GlYear read as a number. When a query returns
' no rows, that section is simply absent from the output.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a Schedule80_IC block from an '80IC' row of ret_Dep1. fig_1 to fig_3 fill the Sikkim,
    ''' Himachal and Uttaranchal amounts, fig_4 to fig_10 fill the seven north-east states, fig_11
    ''' is their total and fig_12 the schedule total. No totals are computed here; every figure is
    ''' copied as stored.
    ''' </summary>
    Public Sub Schedule80IC_2014()
        Dim MyRS As ADODB.Recordset

        ' FileMode.Open throws if the file at ClientPath does not exist, before any XML is
        ' written.
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)

        Dim sr As New IO.StreamReader(fs)
        MyRS = New ADODB.Recordset
        MyRS.CursorLocation = CursorLocationEnum.adUseClient

        ' The positive-total filter runs in the query, so a row whose fig_12 is zero or blank
        ' produces no schedule at all. Only the current row is read below, so if several rows
        ' match, only the first is used.
        MyRS.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC' and val(fig_12)>0", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If MyRS.RecordCount > 0 Then

            sw.WriteLine("<Schedule80_IC>")
            sw.WriteLine(" <Sch80SectionCode>80-IC_IE</Sch80SectionCode>")
            sw.WriteLine(" <DeductInSikkim_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSTRL_SIKKIM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            ' Appending "" turns a DBNull field into an empty string, and Val of that gives 0, so
            ' missing figures print as 0 instead of raising. Val also stops at the first
            ' non-numeric character, so "1500.50" prints as 1500.5 and "12abc" as 12.
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_1").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInSikkim_Und>")

            sw.WriteLine(" <DeductInHimachalP_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_HP</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_2").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInHimachalP_Und>")

            sw.WriteLine(" <DeductInUttaranchal_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_UTTARANCHAL</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_3").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </DeductInUttaranchal_Und>")

            sw.WriteLine(" <DeductInNorthEast>")
            sw.WriteLine(" <Assam_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ASSAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_4").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Assam_Und>")

            sw.WriteLine(" <ArunachalPradesh_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_ARUNPRADESH</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_5").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </ArunachalPradesh_Und>")

            sw.WriteLine(" <Manipur_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MANIPUR</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_6").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Manipur_Und>")

            sw.WriteLine(" <Mizoram_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MIZORAM</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_7").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Mizoram_Und>")

            sw.WriteLine(" <Meghalaya_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_MEGHALAYA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_8").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Meghalaya_Und>")

            sw.WriteLine(" <Nagaland_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_NAGALND</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_9").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Nagaland_Und>")

            sw.WriteLine(" <Tripura_Und>")
            sw.WriteLine("  <Sch80LocOrDescCode>INDSRTL_TRIPURA</Sch80LocOrDescCode>")
            sw.WriteLine("  <Sch80DeductAmtDtls>")
            sw.WriteLine("  <DeductAmountSec80>" & Val(MyRS.Fields("fig_10").Value & "") & "</DeductAmountSec80>")
            sw.WriteLine("  </Sch80DeductAmtDtls>")
            sw.WriteLine(" </Tripura_Und>")

            ' The north-east total is taken from fig_11 rather than added up from fig_4 to fig_10,
            ' so it shows whatever was stored even if it differs from that sum.
            sw.WriteLine("<TotDeductInNorthEast>" & Val(MyRS.Fields("fig_11").Value & "") & "</TotDeductInNorthEast>")
            sw.WriteLine(" </DeductInNorthEast>")

            Dim TotFig_80IC As Double
            TotFig_80IC = Val(MyRS.Fields("fig_12").Value & "")
            sw.WriteLine(" <TotSchedule80_IC>" & TotFig_80IC & "</TotSchedule80_IC>")
            sw.WriteLine("</Schedule80_IC>")

        End If

        ' These closes run whether or not a row was found, so with no rows the _Dup file is still
        ' opened in append mode (created if absent) and left unchanged.
        sr.Close()
        sw.Close()
        MyRS.Close()
        MyRS = Nothing

    End Sub
    ''' <summary>
    ''' Appends one line to the _Dup file. Opening and closing its own stream lets the call sit
    ''' between the section writers, provided none of them holds the file open at that moment.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)
        Dim LStr As String = ""

        sw.WriteLine(TempSTR)
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes the BankAccountDtls block in two passes: first the rows marked descr 'YES', then
    ''' those marked 'NO'. FoundPrimary is shared by both passes, so the opening tag is written only
    ''' once, before the first account of either kind. Ctr counts the accounts written across both
    ''' passes.
    ''' </summary>
    Private Sub GenBank_2015()
        Dim BankSTR As String = ""
        Dim MyRS As ADODB.Recordset

        Dim Ctr As Integer
        Dim FoundPrimary As Boolean

        Ctr = 0
        FoundPrimary = False

        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)

        Dim LStr As String
        LStr = ""

        MyRS = New ADODB.Recordset
        MyRS.CursorLocation = CursorLocationEnum.adUseClient

        MyRS.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If MyRS.RecordCount > 0 Then
            MyRS.MoveFirst()

            Do While Not MyRS.EOF

                ' This branch runs only for the first 'YES' row; later rows skip it because
                ' FoundPrimary is set right after.
                If FoundPrimary = False Then
                    LStr = "<BankAccountDtls>"
                    sw.WriteLine(LStr)

                    ' The flag is written for years 2017, 2018 and 2020 onward, but not for 2019.
                    ' For example, GlYear "2018-19" reads as 2018 and gets the flag, while
                    ' "2019-20" reads as 2019 and does not.
                    If (Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019) Or Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        sw.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                FoundPrimary = True

                ' Before 2019, each 'YES' row becomes a PriBankDetails element, even when there
                ' are several. From 2019 onward it becomes an AddtnlBankDetails element marked
                ' with UseForRefund true.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    LStr = "<PriBankDetails>"
                Else
                    LStr = "<AddtnlBankDetails>"
                End If
                sw.WriteLine(LStr)

                ' IFSC and account number go out unescaped. Only the bank name goes through
                ' SecurityElement.Escape, which turns characters such as & and < into entities, so
                ' "A&B Bank" becomes "A&amp;B Bank".
                LStr = "<IFSCCode>" & MyRS.Fields("Fig_1").Value & "" & "</IFSCCode>"
                sw.WriteLine(LStr)

                LStr = "<BankName>" & System.Security.SecurityElement.Escape(MyRS.Fields("Fig_2").Value & "") & "</BankName>"
                sw.WriteLine(LStr)

                LStr = "<BankAccountNo>" & MyRS.Fields("Fig_3").Value & "" & "</BankAccountNo>"
                sw.WriteLine(LStr)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    LStr = "<UseForRefund>true</UseForRefund>"
                    sw.WriteLine(LStr)
                End If

                ' Cash deposited is reported only for year 2017, and only when Fig_5 reads as a
                ' positive number.
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(MyRS.Fields("Fig_5").Value & "") > 0 Then
                    LStr = "<CashDeposited>" & Val(MyRS.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    sw.WriteLine(LStr)
                End If

                ' Before 2017 the account type is mapped from Fig_4: an exact "Savings" gives SAV,
                ' an exact "Cash Credit" gives CCT, and anything else, including a blank value,
                ' gives CUR.
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    If (MyRS.Fields("Fig_4").Value & "") = "Savings" Then
                        BankSTR = "SAV"
                    Else
                        If (MyRS.Fields("Fig_4").Value & "") = "Cash Credit" Then
                            BankSTR = "CCT"
                        Else
                            BankSTR = "CUR"
                        End If
                    End If

                    LStr = "<BankAccountType>" & BankSTR & "</BankAccountType>"
                    sw.WriteLine(LStr)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    LStr = "</PriBankDetails>"
                Else
                    LStr = "</AddtnlBankDetails>"
                End If
                sw.WriteLine(LStr)
                Ctr = Ctr + 1
                MyRS.MoveNext()

            Loop
        End If

        ' The same recordset object is closed and reopened for the second query, so this close
        ' must come before the next Open.
        MyRS.Close()

        ' 'NO' rows are always written as AddtnlBankDetails. From 2019 onward they carry
        ' UseForRefund false, which sets them apart from the 'YES' rows written above.
        MyRS.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If MyRS.RecordCount > 0 Then
            MyRS.MoveFirst()

            Do While Not MyRS.EOF

                ' This branch writes the opening tag only when the first pass found no 'YES' rows.
                If FoundPrimary = False Then
                    LStr = "<BankAccountDtls>"
                    sw.WriteLine(LStr)

                    If (Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019) Or Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        sw.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                    End If
                End If
                FoundPrimary = True

                LStr = "<AddtnlBankDetails>"
                sw.WriteLine(LStr)

                LStr = "<IFSCCode>" & MyRS.Fields("Fig_1").Value & "" & "</IFSCCode>"
                sw.WriteLine(LStr)

                LStr = "<BankName>" & System.Security.SecurityElement.Escape(MyRS.Fields("Fig_2").Value & "") & "</BankName>"
                sw.WriteLine(LStr)

                LStr = "<BankAccountNo>" & MyRS.Fields("Fig_3").Value & "" & "</BankAccountNo>"
                sw.WriteLine(LStr)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    LStr = "<UseForRefund>false</UseForRefund>"
                    sw.WriteLine(LStr)
                End If

                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(MyRS.Fields("Fig_5").Value & "") > 0 Then
                    LStr = "<CashDeposited>" & Val(MyRS.Fields("Fig_5").Value & "") & "</CashDeposited>"
                    sw.WriteLine(LStr)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    If (MyRS.Fields("Fig_4").Value & "") = "Savings" Then
                        BankSTR = "SAV"
                    Else
                        If (MyRS.Fields("Fig_4").Value & "") = "Cash Credit" Then
                            BankSTR = "CCT"
                        Else
                            BankSTR = "CUR"
                        End If
                    End If

                    LStr = "<BankAccountType>" & BankSTR & "</BankAccountType>"
                    sw.WriteLine(LStr)
                End If

                LStr = "</AddtnlBankDetails>"
                sw.WriteLine(LStr)
                Ctr = Ctr + 1
                MyRS.MoveNext()
            Loop
        End If

        MyRS.Close()

        ' The closing tag is written only if an opening tag was written, so with no bank rows the
        ' whole block is omitted. Before 2017 the BankAccounts count includes both passes; for
        ' example, one 'YES' row and two 'NO' rows give 3.
        If FoundPrimary = True Then

            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                LStr = "<BankAccounts>" & CStr(Ctr) & "</BankAccounts>"
                sw.WriteLine(LStr)
            End If

            LStr = "</BankAccountDtls>"
            sw.WriteLine(LStr)
        End If
        sw.Close()

    End Sub
    ''' <summary>
    ''' Writes a ScheduleICDS block from the first ICDS row of ret_taxes. The amounts come from
    ''' columns whose names describe other data (name_bank, circle, tan and so on); the pairing of
    ''' each column with its tag is fixed only by these lines. A null or non-numeric value is
    ''' written as 0 through Val.
    ''' </summary>
    Private Sub ICDS()
        Dim fsr As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fsr)

        Dim LStr As String
        LStr = ""
        Dim MyRS As ADODB.Recordset
        MyRS = New ADODB.Recordset
        MyRS.CursorLocation = CursorLocationEnum.adUseClient


        MyRS.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'ICDS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If MyRS.RecordCount > 0 Then
            MyRS.MoveFirst()
            sw.WriteLine("<ScheduleICDS>")
            sw.WriteLine("<AccPolicyAmt>" & Val(MyRS.Fields("name_bank").Value & "") & "</AccPolicyAmt>")
            sw.WriteLine("<InventoriesValue>" & Val(MyRS.Fields("add_bank1").Value & "") & "</InventoriesValue>")
            sw.WriteLine("<ConstContractsAmt>" & Val(MyRS.Fields("add_bank2").Value & "") & "</ConstContractsAmt>")
            sw.WriteLine("<RevenueRcgAmt>" & Val(MyRS.Fields("bank_amt").Value & "") & "</RevenueRcgAmt>")
            sw.WriteLine("<TangibleFixedAsset>" & Val(MyRS.Fields("circle").Value & "") & "</TangibleFixedAsset>")
            sw.WriteLine("<ForeignExgRates>" & Val(MyRS.Fields("tan").Value & "") & "</ForeignExgRates>")
            sw.WriteLine("<GovtGrants>" & Val(MyRS.Fields("amt_recd").Value & "") & "</GovtGrants>")
            sw.WriteLine("<Securities>" & Val(MyRS.Fields("rate_intt").Value & "") & "</Securities>")
            sw.WriteLine("<BorrowingCosts>" & Val(MyRS.Fields("last_amt").Value & "") & "</BorrowingCosts>")
            sw.WriteLine("<ProvAssets>" & Val(MyRS.Fields("nat_payment").Value & "") & "</ProvAssets>")
            ' Before 2018, fig_tot1 is written as stored, even when it is negative. From 2018
            ' onward, a negative total goes into TotalNetAmtNegative as its magnitude, so -2500 is
            ' written as 2500, while zero and positive totals stay in TotalNetAmt.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("<TotalNetAmt>" & Val(MyRS.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
            Else
                If Val(MyRS.Fields("fig_tot1").Value & "") >= 0 Then
                    sw.WriteLine("<TotalNetAmt>" & Val(MyRS.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
                Else
                    sw.WriteLine("<TotalNetAmtNegative>" & Val(MyRS.Fields("fig_tot1").Value & "") * -1 & "</TotalNetAmtNegative>")
                End If
            End If
            sw.WriteLine("</ScheduleICDS>")

        End If

        ' Both the recordset and the writer are closed whether or not a row was found; the writer
        ' must be closed for its buffered lines to reach the file.
        MyRS.Close()
        sw.Close()
    End Sub
End Class
