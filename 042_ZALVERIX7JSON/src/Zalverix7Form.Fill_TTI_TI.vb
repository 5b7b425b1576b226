' Writes the refund, bank-account and total-income parts of an XML return by appending fragments
' to the file at ClientPath plus "_Dup", one procedure per section. Each Sub opens that file in
' append mode, reads figures for the client in mdMain.Glcode through the shared ADODB connection
' con, writes its tags and closes the file, so the caller's call order decides the element order
' in the output. Which tags appear depends on the year number taken from the first four characters
' of mdMain.GlYear. Fill_TI_2017_2 adds its aggregate income into the shared GLTI2018, which
' Fill_TI_2018 writes as TotalTI, so Fill_TI_2017_2 must run first for the total to include it.
Imports System.IO
Imports ADODB

Partial Public Class Zalverix7Form
    Inherits Form

    ''' <summary>
    ''' Writes the Refund block. It starts with the refund due from zalverix_1. Before 2015 it then
    ''' writes one bank account from that same row; from 2015 it builds a BankAccountDtls list from
    ''' ret_Dep1 NEWBA rows, with refund accounts (descr YES) before the others (descr NO).
    ''' </summary>
    Private Sub Fill_TTI_2014_1()
        ' Set once any bank row has been written, so the BankAccountDtls opening tag appears only
        ' once across both loops; it also decides whether the closing tag is written.
        Dim i1 As Boolean = False
        ' Counts rows from both loops, e.g. 2 YES rows and 1 NO row give 3.
        Dim p_Count As Double = 0
        Dim f1 As FileStream
        ' FileMode.Append creates the file if it is missing and otherwise adds to its end, so
        ' fragments from earlier calls are kept.
        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(f1)
        Dim str1 As String = ""
        Dim d1 As Double = 0
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsbank As New Recordset
        rsbank.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in the client code are doubled so the value stays inside the SQL string
        ' literal. With no matching row, RefundDue is written as 0.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d1 = Val(rs("fig_refund").Value & "")
        End If
        rs.Close()

        ' Reopened so the before-2015 branch can read bank fields from the client's row.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        sw.WriteLine("<Refund>")
        sw.WriteLine("<RefundDue>" & d1 & "</RefundDue>")

        ' Val(Mid(GlYear,1,4)) turns the first four characters into a year number: a value
        ' starting "2021" gives 2021, and non-numeric text gives 0, which falls into the
        ' before-2015 branches.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
            sw.WriteLine("<NetTaxPyblOn115TDInc>0</NetTaxPyblOn115TDInc>")
        End If

        If Val(Mid(mdMain.GlYear, 1, 4)) < 2015 Then
            sw.WriteLine("<BankAccountNumber>" & rs("bank_acc_no").Value & "" & "</BankAccountNumber>")
            sw.WriteLine("<DepositToBankAccount>")
            sw.WriteLine("<IFSCCode>" & rs("bank_micr").Value & "</IFSCCode>")
            ' A bank_acc_type of 1 maps to SAV; any other value, including empty, maps to CUR.
            sw.WriteLine("<BankAccountType>" & IIf(Val(rs("bank_acc_type").Value & "") = 1, "SAV", "CUR") & "</BankAccountType>")
            sw.WriteLine("</DepositToBankAccount>")

        Else
            ' Refund accounts are read first so that, before 2019, they are written as
            ' PriBankDetails ahead of the others.
            rsbank.Open("select * from ret_Dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rsbank.RecordCount > 0 Then
                rsbank.MoveFirst()
                While Not rsbank.EOF
                    If Not i1 Then
                        str1 = "<BankAccountDtls>"
                        sw.WriteLine(str1)

                        ' VB's And binds tighter than Or, so the flag is written for 2017, 2018
                        ' and 2020 onward but not for 2019. The same flag in the second loop is
                        ' written for every year from 2017.
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 And Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                            sw.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                        End If
                    End If
                    i1 = True
                    ' Before 2019 the refund account is the primary one. From 2019 every account
                    ' is additional, and the refund choice is carried by UseForRefund.
                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
                        str1 = "<PriBankDetails>"
                    Else
                        str1 = "<AddtnlBankDetails>"
                    End If
                    sw.WriteLine(str1)

                    str1 = "<IFSCCode>" & rsbank("Fig_1").Value & "" & "</IFSCCode>"
                    sw.WriteLine(str1)

                    ' Only the bank name goes through SecurityElement.Escape, which replaces
                    ' characters such as & and < with XML entities.
                    str1 = "<BankName>" & System.Security.SecurityElement.Escape(rsbank("Fig_2").Value & "") & "</BankName>"
                    sw.WriteLine(str1)

                    str1 = "<BankAccountNo>" & rsbank("Fig_3").Value & "" & "</BankAccountNo>"
                    sw.WriteLine(str1)
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                        sw.WriteLine("<UseForDigitalRcptPymnt>false</UseForDigitalRcptPymnt>")
                    End If

                    ' Cash deposited is reported only for 2017 and only when positive. VB's And
                    ' evaluates both sides, so Fig_5 is read in other years too.
                    If Val(Mid(mdMain.GlYear, 1, 4)) = 2017 And Val(rsbank("Fig_5").Value & "") > 0 Then
                        str1 = "<CashDeposited>" & Val(rsbank("Fig_5").Value & "") & "</CashDeposited>"
                        sw.WriteLine(str1)
                    End If

                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                        ' Before 2017, an account type of exactly "Savings" gives SAV; any other
                        ' text gives CUR.
                        str1 = "<BankAccountType>" & IIf((rsbank("Fig_4").Value & "") = "Savings", "SAV", "CUR") & "</BankAccountType>"
                        sw.WriteLine(str1)
                    End If

                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
                        str1 = "</PriBankDetails>"

                    Else
                        ' Write without a line break puts this tag on the same line as the closing
                        ' tag that follows.
                        sw.Write("<UseForRefund>true</UseForRefund>")
                        str1 = "</AddtnlBankDetails>"
                    End If
                    sw.WriteLine(str1)
                    p_Count = p_Count + 1
                    rsbank.MoveNext()
                End While
            End If

            rsbank.Close()
            ' Non-refund accounts always go into AddtnlBankDetails. The BankAccountDtls opening
            ' tag is written here only when the first loop found no rows.
            rsbank.Open("select * from ret_Dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rsbank.RecordCount > 0 Then
                rsbank.MoveFirst()
                While Not rsbank.EOF
                    If Not i1 Then
                        str1 = "<BankAccountDtls>"
                        sw.WriteLine(str1)
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
                            sw.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                        End If
                    End If
                    i1 = True
                    str1 = "<AddtnlBankDetails>"
                    sw.WriteLine(str1)

                    str1 = "<IFSCCode>" & rsbank("Fig_1").Value & "" & "</IFSCCode>"
                    sw.WriteLine(str1)

                    str1 = "<BankName>" & System.Security.SecurityElement.Escape(rsbank("Fig_2").Value & "") & "</BankName>"
                    sw.WriteLine(str1)

                    str1 = "<BankAccountNo>" & rsbank("Fig_3").Value & "" & "</BankAccountNo>"
                    sw.WriteLine(str1)
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                        sw.WriteLine("<UseForDigitalRcptPymnt>false</UseForDigitalRcptPymnt>")
                    End If

                    If Val(Mid(mdMain.GlYear, 1, 4)) = 2017 And Val(rsbank("Fig_5").Value & "") > 0 Then
                        str1 = "<CashDeposited>" & Val(rsbank("Fig_5").Value & "") & "</CashDeposited>"
                        sw.WriteLine(str1)
                    End If

                    If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                        str1 = "<BankAccountType>" & IIf((rsbank("Fig_4").Value & "") = "Savings", "SAV", "CUR") & "</BankAccountType>"
                        sw.WriteLine(str1)
                    End If

                    ' From 2019 these accounts are marked as not used for refund, the opposite of
                    ' the true flag given to the descr YES rows.
                    If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                        sw.Write("<UseForRefund>false</UseForRefund>")
                    End If

                    str1 = "</AddtnlBankDetails>"
                    sw.WriteLine(str1)
                    p_Count = p_Count + 1
                    rsbank.MoveNext()
                End While

            End If
            rsbank.Close()

            ' With no NEWBA rows at all, no BankAccountDtls element is written.
            If i1 Then
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2017 Then
                    ' The count is written only before 2017, e.g. "<BankAccounts>3</BankAccounts>"
                    ' for three rows.
                    str1 = "<BankAccounts>" & p_Count & "</BankAccounts>"
                    sw.WriteLine(str1)
                End If
                str1 = "</BankAccountDtls>"
                sw.WriteLine(str1)
            End If
        End If
        sw.WriteLine("</Refund>")
        ' Written after Refund closes, with a fixed NO value.
        sw.WriteLine("<AssetOutsideIndiaFlg>NO</AssetOutsideIndiaFlg>")
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes the ExemptionUs11_13Dtl block. Anonymous donations are fixed at 0, and OtherThanAD
    ''' takes num3 of the client's T_F_2 efile row, or 0 when that row is missing.
    ''' </summary>
    Private Sub Fill_TI_2014_2()
        Dim f1 As FileStream
        Dim sw As StreamWriter

        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        sw = New StreamWriter(f1)

        Dim str1 As String = ""

        Dim d1 As Double = 0

        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient

        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_2'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d1 = Val(rs("num3").Value & "")
        End If
        rs.Close()
        sw.WriteLine("<ExemptionUs11_13Dtl>")
        sw.WriteLine("<AnonymousDonationVC>0</AnonymousDonationVC>")
        sw.WriteLine("<OtherThanAD>" & d1 & "</OtherThanAD>")
        sw.WriteLine("</ExemptionUs11_13Dtl>")
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes AggregateIncomeUs1112 from fig_tot_heads in zalverix_1, then VcCorpusSec11 from num2
    ''' of the T_F_1 efile row.
    ''' </summary>
    Private Sub Fill_TI_2014_1()
        Dim f1 As FileStream
        Dim sw As StreamWriter

        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        sw = New StreamWriter(f1)

        Dim str1 As String = ""

        Dim d1 As Double = 0

        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient

        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d1 = Val(rs("fig_tot_heads").Value & "")
        End If
        rs.Close()


        sw.WriteLine("<AggregateIncomeUs1112>" & d1 & "</AggregateIncomeUs1112>")


        ' Reset so that a missing T_F_1 row writes 0 instead of repeating the aggregate income.
        d1 = 0
        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d1 = Val(rs("num2").Value & "")
        End If
        rs.Close()
        sw.WriteLine("<VcCorpusSec11>" & d1 & "</VcCorpusSec11>")

        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes the accumulated GLTI2018 as TotalTI, clamped at 0 and rounded to a whole number
    ''' without grouping, e.g. -500 gives 0 and 12345.6 gives 12346.
    ''' </summary>
    Private Sub Fill_TI_2018()
        Dim f1 As FileStream
        Dim sw As StreamWriter

        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        sw = New StreamWriter(f1)

        If GLTI2018 >= 0 Then
            sw.WriteLine("<TotalTI>" & Format(GLTI2018, "###0") & "</TotalTI>")
        Else
            sw.WriteLine("<TotalTI>" & Format(0, "###0") & "</TotalTI>")
        End If

        sw.Close()
    End Sub

    ''' <summary>
    ''' Writes VcCorpusSec11, choosing the figure by year. VcCorpusSec11() repeats the same lookup,
    ''' so a change to one should be made in both.
    ''' </summary>
    Private Sub Fill_TI_2017_1()

        Dim f1 As FileStream
        Dim sw As StreamWriter

        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        sw = New StreamWriter(f1)

        Dim str1 As String = ""

        Dim d1 As Double = 0
        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient

        d1 = 0
        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d1 = Val(rs("num2").Value & "")
        End If
        rs.Close()

        ' From 2018, txt1 of the D_CONTR row replaces num2 when that row exists, even if txt1 is
        ' empty (Val gives 0).
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            rs.Open("select txt1 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d1 = Val(rs("txt1").Value & "")
            End If

            rs.Close()
        End If

        ' From 2019, txt2 replaces both. For 2019 with num2 100000, txt1 40000 and txt2 60000 the
        ' result is 60000; for 2018 it is 40000.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
            rs.Open("select txt2 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d1 = Val(rs("txt2").Value & "")
            End If

            rs.Close()
        End If

        sw.WriteLine("<VcCorpusSec11>" & d1 & "</VcCorpusSec11>")

        sw.Close()
    End Sub

    ''' <summary>
    ''' Returns the same year-dependent corpus figure that Fill_TI_2017_1 writes, without touching
    ''' the output file.
    ''' </summary>
    Private Function VcCorpusSec11() As Double
        Dim str1 As String = ""

        Dim d2 As Double = 0
        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient


        d2 = 0
        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d2 = Val(rs("num2").Value & "")
        End If
        rs.Close()

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            rs.Open("select txt1 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d2 = Val(rs("txt1").Value & "")
            End If

            rs.Close()

        End If

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
            rs.Open("select txt2 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d2 = Val(rs("txt2").Value & "")
            End If

            rs.Close()
        End If


        VcCorpusSec11 = d2
    End Function

    ''' <summary>
    ''' Works out aggregate income as fig_tot_heads less the corpus (num2 plus txt2), writes it as
    ''' AggregateIncomeUs1112 and adds it to GLTI2018 for Fill_TI_2018.
    ''' </summary>
    Private Sub Fill_TI_2017_2()
        Dim f1 As FileStream
        Dim sw As StreamWriter

        f1 = New FileStream(ClientPath + "_Dup", FileMode.Append)
        sw = New StreamWriter(f1)

        Dim str1 As String = ""

        Dim d2 As Double = 0
        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient

        d2 = 0
        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d2 = Val(rs("num2").Value & "")
        End If
        rs.Close()

        ' Unlike VcCorpusSec11(), txt2 is read in every year and added to num2 instead of
        ' replacing it.
        rs.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d2 += Val(rs("txt2").Value & "")
        End If

        rs.Close()

        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' This subtracts num2 plus txt2 from fig_tot_heads, e.g. 500000 - (100000 + 50000) =
            ' 350000. With no zalverix_1 row, d2 stays the sum itself.
            d2 = Val(rs("fig_tot_heads").Value & "") - d2
        End If
        rs.Close()

        ' When GLSec12 is False the computed figure becomes 0. This does not affect a num9 value
        ' read below.
        If GLSec12 = False Then
            d2 = 0
        End If

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            ' From 2018, existing N12 rows override the computed figure. After Open the cursor
            ' rests on the first row, so num9 comes from the row with the lowest numeric num1.
            rs.Open("select num9 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'N12' order by val(num1)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                sw.WriteLine("<AggregateIncomeUs1112>" & Val(rs("num9").Value & "") & "</AggregateIncomeUs1112>")
                ' The figure written is the one added to GLTI2018, so TotalTI matches the written
                ' aggregate.
                GLTI2018 = GLTI2018 + Val(rs("num9").Value & "")
            Else
                sw.WriteLine("<AggregateIncomeUs1112>" & d2 & "</AggregateIncomeUs1112>")
                ' Same running total as above, here with the computed figure.
                GLTI2018 = GLTI2018 + d2
            End If
            rs.Close()

        Else
            sw.WriteLine("<AggregateIncomeUs1112>" & d2 & "</AggregateIncomeUs1112>")
            GLTI2018 = GLTI2018 + d2
        End If

        sw.Close()

    End Sub
End Class
