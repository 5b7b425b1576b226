' Appends XML fragments for a return to the file at ClientPath & "_Dup", and each method writes
' one fragment. Each method opens that file in append mode, reads rows for the current Glcode over
' the shared connection con, writes its elements and closes the writer, so the order of calls sets
' the order of elements. Elements are chosen by the four-digit year at the start of GlYear. Two
' shared fields link the methods. GLSec12 is set by Fill_SCH or Fill_SCH_CHK and read by
' Fill_TI_2017_2, which adds to GLTI2018, and Fill_TI_2018 then writes GLTI2018, so the written
' totals depend on that call order.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes the Refund block. Before 2015 the bank details come from one zalverix_1 row; later
    ''' they come from every ret_Dep1 NEWBA row. flg and Count carry across both ret_Dep1 loops, so
    ''' the opening BankAccountDtls tag and the account count cover YES and NO rows together.
    ''' </summary>
    Private Sub Fill_TTI_2014_1()
        Dim flg As Boolean = False
        Dim Count As Double = 0
        ' Append mode creates the file if it is missing. The Finally block closes the writer so
        ' the next method can reopen the same path.
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim RefAmt As Double = 0

        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsEmp1 As New ADODB.Recordset : rsEmp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Try

        ' Only the first row's fig_refund is used. Appending "" turns a Null field into an empty
        ' string, and Val of that gives 0, so a missing row or empty field writes RefundDue 0.
        rsEmp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            RefAmt = Val(rsEmp!fig_refund & "")
        End If
        rsEmp.Close()

        ' Reopens the same query so its fields are at hand for the pre-2015 bank block. This
        ' recordset stays open until the Finally block.
        rsEmp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        srmWrite_File.WriteLine("<Refund>")
        srmWrite_File.WriteLine("<RefundDue>" & RefAmt & "</RefundDue>")

        ' The year is the first four characters of GlYear, so "2021-22" yields 2021 and the fixed
        ' element is written.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            srmWrite_File.WriteLine("<NetTaxPyblOn115TDInc>0</NetTaxPyblOn115TDInc>")
        End If

        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If rsEmp.RecordCount > 0 Then
                srmWrite_File.WriteLine("<BankAccountNumber>" & rsEmp!bank_acc_no & "" & "</BankAccountNumber>")
                srmWrite_File.WriteLine("<DepositToBankAccount>")
                srmWrite_File.WriteLine("<IFSCCode>" & rsEmp!bank_micr & "</IFSCCode>")
                ' An account type of 1 becomes SAV, and any other value, empty included, becomes
                ' CUR.
                srmWrite_File.WriteLine("<BankAccountType>" & IIf(Val(rsEmp!bank_acc_type & "") = 1, "SAV", "CUR") & "</BankAccountType>")
                srmWrite_File.WriteLine("</DepositToBankAccount>")
            End If
        Else
            ' Rows marked YES are written first, then the NO rows from the second query.
            rsEmp1.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEmp1.RecordCount > 0 Then
                rsEmp1.MoveFirst()
                Do While Not rsEmp1.EOF
                    If flg = False Then
                        temp = "<BankAccountDtls>"
                        srmWrite_File.WriteLine(temp)
                        ' And binds tighter than Or, so the flag is written for 2017, 2018 and
                        ' from 2020 onward, but not for 2019 when this loop opens the block. The
                        ' NO loop below writes it for every year from 2017, so in 2019 the flag
                        ' appears only if there are no YES rows.
                        If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019 Or Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            srmWrite_File.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                        End If
                    End If
                    flg = True

                    ' Before 2019 a YES account goes in PriBankDetails. From 2019 it goes in
                    ' AddtnlBankDetails with UseForRefund true.
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        temp = "<PriBankDetails>"
                    Else
                        temp = "<AddtnlBankDetails>"
                    End If

                    srmWrite_File.WriteLine(temp)

                    temp = "<IFSCCode>" & rsEmp1!Fig_1 & "" & "</IFSCCode>"
                    srmWrite_File.WriteLine(temp)

                    ' Only the bank name goes through SecurityElement.Escape, which turns
                    ' characters such as & and < into XML entities.
                    temp = "<BankName>" & System.Security.SecurityElement.Escape(rsEmp1!Fig_2 & "") & "</BankName>"
                    srmWrite_File.WriteLine(temp)

                    temp = "<BankAccountNo>" & rsEmp1!Fig_3 & "" & "</BankAccountNo>"
                    srmWrite_File.WriteLine(temp)

                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        srmWrite_File.WriteLine("<UseForDigitalRcptPymnt>false</UseForDigitalRcptPymnt>")
                    End If

                    ' CashDeposited is written only for 2017 and only when Fig_5 is above zero, so
                    ' 0 or an empty value omits the element.
                    If Val(Mid(GlYear, 1, 4)) = 2017 And Val(rsEmp1!Fig_5 & "") > 0 Then
                        temp = "<CashDeposited>" & Val(rsEmp1!Fig_5 & "") & "</CashDeposited>"
                        srmWrite_File.WriteLine(temp)
                    End If

                    If Val(Mid(GlYear, 1, 4)) < 2017 Then
                        ' Only the exact text "Savings" maps to SAV. Any other Fig_4 value maps to
                        ' CUR.
                        temp = "<BankAccountType>" & IIf(rsEmp1!Fig_4 & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                        srmWrite_File.WriteLine(temp)
                    End If

                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        temp = "</PriBankDetails>"
                    Else
                        ' Write rather than WriteLine, so this element shares a line with the
                        ' closing tag written next.
                        srmWrite_File.Write("<UseForRefund>true</UseForRefund>")
                        temp = "</AddtnlBankDetails>"
                    End If

                    srmWrite_File.WriteLine(temp)
                    ' Count grows for each account in both loops. For example, two YES rows and
                    ' one NO row give 3.
                    Count = Count + 1
                    rsEmp1.MoveNext()
                Loop
            End If
            rsEmp1.Close()

            ' NO rows always use AddtnlBankDetails, with UseForRefund false from 2019.
            rsEmp1.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEmp1.RecordCount > 0 Then
                rsEmp1.MoveFirst()
                Do While Not rsEmp1.EOF
                    If flg = False Then
                        temp = "<BankAccountDtls>"
                        srmWrite_File.WriteLine(temp)
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            srmWrite_File.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                        End If
                    End If
                    flg = True

                    temp = "<AddtnlBankDetails>"
                    srmWrite_File.WriteLine(temp)

                    temp = "<IFSCCode>" & rsEmp1!Fig_1 & "" & "</IFSCCode>"
                    srmWrite_File.WriteLine(temp)

                    temp = "<BankName>" & System.Security.SecurityElement.Escape(rsEmp1!Fig_2 & "") & "</BankName>"
                    srmWrite_File.WriteLine(temp)

                    temp = "<BankAccountNo>" & rsEmp1!Fig_3 & "" & "</BankAccountNo>"
                    srmWrite_File.WriteLine(temp)

                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        srmWrite_File.WriteLine("<UseForDigitalRcptPymnt>false</UseForDigitalRcptPymnt>")
                    End If

                    If Val(Mid(GlYear, 1, 4)) = 2017 And Val(rsEmp1!Fig_5 & "") > 0 Then
                        temp = "<CashDeposited>" & Val(rsEmp1!Fig_5 & "") & "</CashDeposited>"
                        srmWrite_File.WriteLine(temp)
                    End If

                    If Val(Mid(GlYear, 1, 4)) < 2017 Then
                        temp = "<BankAccountType>" & IIf(rsEmp1!Fig_4 & "" = "Savings", "SAV", "CUR") & "</BankAccountType>"
                        srmWrite_File.WriteLine(temp)
                    End If

                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        srmWrite_File.Write("<UseForRefund>false</UseForRefund>")
                    End If

                    temp = "</AddtnlBankDetails>"
                    srmWrite_File.WriteLine(temp)
                    Count = Count + 1
                    rsEmp1.MoveNext()
                Loop
            End If
            rsEmp1.Close()

            ' The closing tag is written only if a loop opened the block. Before 2017 the combined
            ' account count goes just before it.
            If flg = True Then
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    temp = "<BankAccounts>" & Count & "</BankAccounts>"
                    srmWrite_File.WriteLine(temp)
                End If

                temp = "</BankAccountDtls>"
                srmWrite_File.WriteLine(temp)
            End If
        End If

        ' Refund is closed for every year, and the fixed asset flag follows it.
        srmWrite_File.WriteLine("</Refund>")
        srmWrite_File.WriteLine("<AssetOutsideIndiaFlg>NO</AssetOutsideIndiaFlg>")
        Finally
            ' The Finally block closes rsEmp and the writer even when a query fails. rsEmp1 is
            ' closed after each loop instead.
            If rsEmp.State = ADODB.ObjectStateEnum.adStateOpen Then rsEmp.Close()
            srmWrite_File.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the section 11/13 exemption block. The amount is num3 of the first T_F_2 row, or 0 if
    ''' there is none, and anonymous donations are always 0.
    ''' </summary>
    Private Sub Fill_TI_2014_2()
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim Amt As Double = 0
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        rsEmp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Val(rsEmp!num3 & "")
        End If
        rsEmp.Close()

        srmWrite_File.WriteLine("<ExemptionUs11_13Dtl>")
        srmWrite_File.WriteLine("<AnonymousDonationVC>0</AnonymousDonationVC>")
        srmWrite_File.WriteLine("<OtherThanAD>" & Amt & "</OtherThanAD>")
        srmWrite_File.WriteLine("</ExemptionUs11_13Dtl>")
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Writes two elements: fig_tot_heads from zalverix_1, then num2 from the first T_F_1 row.
    ''' </summary>
    Private Sub Fill_TI_2014_1()
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim Amt As Double = 0
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        rsEmp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Val(rsEmp!fig_tot_heads & "")
        End If
        rsEmp.Close()

        srmWrite_File.WriteLine("<AggregateIncomeUs1112>" & Amt & "</AggregateIncomeUs1112>")

        ' Resets the amount so a missing T_F_1 row writes 0 rather than the total-income figure.
        Amt = 0
        rsEmp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Val(rsEmp!num2 & "")
        End If
        rsEmp.Close()
        srmWrite_File.WriteLine("<VcCorpusSec11>" & Amt & "</VcCorpusSec11>")
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Writes the running GLTI2018 total that Fill_TI_2017_2 built up. The "###0" format has no
    ''' grouping and rounds to a whole number, so 1234567.6 gives 1234568, and a negative total is
    ''' written as 0.
    ''' </summary>
    Private Sub Fill_TI_2018()
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        If GLTI2018 >= 0 Then
            srmWrite_File.WriteLine("<TotalTI>" & VB.Format(GLTI2018, "###0") & "</TotalTI>")
        Else
            srmWrite_File.WriteLine("<TotalTI>" & VB.Format(0, "###0") & "</TotalTI>")
        End If
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Later years override earlier sources, but only when a row exists. From 2018 txt1 of the
    ''' D_CONTR row replaces num2, and from 2019 txt2 replaces that. For 2019 with no D_CONTR row,
    ''' the T_F_1 num2 value stays.
    ''' </summary>
    Private Sub Fill_TI_2017_1()
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim Amt As Double = 0
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Amt = 0
        rsEmp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Val(rsEmp!num2 & "")
        End If
        rsEmp.Close()

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rsEmp.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEmp.RecordCount > 0 Then
                rsEmp.MoveFirst()
                Amt = Val(rsEmp!txt1 & "")
            End If
            rsEmp.Close()
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            rsEmp.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEmp.RecordCount > 0 Then
                rsEmp.MoveFirst()
                Amt = Val(rsEmp!txt2 & "")
            End If
            rsEmp.Close()
        End If

        srmWrite_File.WriteLine("<VcCorpusSec11>" & Amt & "</VcCorpusSec11>")
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Builds the section 11/12 aggregate and adds it to GLTI2018, so this must run before
    ''' Fill_TI_2018 for the total to include it. The corpus figures num2 and txt2 are summed first
    ''' and then taken from total income.
    ''' </summary>
    Private Sub Fill_TI_2017_2()
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim Amt As Double = 0
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Amt = 0
        rsEmp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Val(rsEmp!num2 & "")
        End If
        rsEmp.Close()

        rsEmp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Amt = Amt + Val(rsEmp!txt2 & "")
        End If
        rsEmp.Close()

        rsEmp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            ' The amount is total income minus the corpus figures. For example, 500000 - (100000 +
            ' 50000) gives 350000. With no zalverix_1 row, Amt keeps the positive sum of the corpus
            ' figures instead.
            Amt = Val(rsEmp!fig_tot_heads & "") - Amt
        End If
        rsEmp.Close()

        ' GLSec12 is only ever set here by the schedule scans, so Fill_SCH or Fill_SCH_CHK must
        ' already have found the registration element. Otherwise the amount becomes 0.
        If GLSec12 = False Then
            Amt = 0
        End If

        ' From 2018, an N12 row takes over. num9 of the first row in val(num1) order is read
        ' directly because the cursor starts on it, and the computed amount is used only when no
        ' N12 row exists.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rsEmp.Open("select num9 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N12' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsEmp.RecordCount > 0 Then
                srmWrite_File.WriteLine("<AggregateIncomeUs1112>" & Val(rsEmp!num9 & "") & "</AggregateIncomeUs1112>")
                GLTI2018 = GLTI2018 + Val(rsEmp!num9 & "")
            Else
                srmWrite_File.WriteLine("<AggregateIncomeUs1112>" & Amt & "</AggregateIncomeUs1112>")
                GLTI2018 = GLTI2018 + Amt
            End If
            rsEmp.Close()
        Else
            srmWrite_File.WriteLine("<AggregateIncomeUs1112>" & Amt & "</AggregateIncomeUs1112>")
            GLTI2018 = GLTI2018 + Amt
        End If
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Copies each stored txtmem fragment of the given type, in val(num1) order, to the file as one
    ''' line. It also sets GLSec12 when a fragment matches the registration element exactly.
    ''' </summary>
    Private Sub Fill_SCH(ByVal TempType As String)
        Dim fsfsFile As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim srmWrite_File As StreamWriter = New StreamWriter(fsfsFile)
        Dim temp As String = ""
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsEmp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Do While Not rsEmp.EOF
                srmWrite_File.WriteLine(rsEmp!txtmem.Value)
                ' Only an exact string match sets the flag, and nothing here sets it back to
                ' False.
                If rsEmp!txtmem = "<RegUs12A_12AA>Y</RegUs12A_12AA>" Then
                    GLSec12 = True
                End If
                rsEmp.MoveNext()
            Loop
        End If
        rsEmp.Close()
        srmWrite_File.Close()
    End Sub
    ''' <summary>
    ''' Performs the same scan for the registration element without writing anything, so GLSec12 can
    ''' be set before Fill_TI_2017_2 even when that schedule is not written.
    ''' </summary>
    Private Sub Fill_SCH_CHK(ByVal TempType As String)
        Dim temp As String = ""
        Dim rsEmp As New ADODB.Recordset : rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rsEmp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsEmp.RecordCount > 0 Then
            rsEmp.MoveFirst()
            Do While Not rsEmp.EOF
                If rsEmp!txtmem = "<RegUs12A_12AA>Y</RegUs12A_12AA>" Then
                    GLSec12 = True
                End If
                rsEmp.MoveNext()
            Loop
        End If
        rsEmp.Close()
    End Sub
End Class
