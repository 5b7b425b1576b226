' Appends two XML fragments for income-tax schedules to a sibling file named ClientPath plus
' "_Dup", reading each schedule's figures from an ADO connection filtered by the shared Glcode.
' ScheduleFSI_2014_Details writes one foreign-income block per matching ret_taxes row, and
' Schedule80IA_2014 writes a single 80-IA deduction block from the first matching ret_Dep1 row.
' Each method opens its own writer in append mode and closes it before returning, so whatever
' order the caller runs them in is the order their fragments appear. Neither writes anything, not
' even an empty wrapper, when its query finds no rows.
Imports System.IO
Imports System.Enum
Imports System.Object
Imports System.DBNull
Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the ZalverixScheduleFsiAy2014 fragment with one ScheduleFsiAy2014 child per record.
    ''' </summary>
    Sub ScheduleFSI_2014_Details(ByRef das As DataSet)
        ' FileMode.Append creates the "_Dup" file if it is absent, and otherwise positions at its
        ' end, so earlier fragments are kept.
        Dim fs As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim m_Write As StreamWriter = New StreamWriter(fs)
        Dim test10 As String = ""
        Dim ff As Double = 1
        Dim rs1 As ADODB.Recordset
        Dim myinvest As Double
        Dim myitems As Double
        rs1 = New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the first four characters of GlYear are compared; "2014-15" yields 2014, so the
        ' query also drops rows whose rate_intt text is exactly '0'. A year that does not start
        ' with digits gives 0 and takes the unfiltered query.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal.
            rs1.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rs1.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        ' A client-side static cursor reports an exact RecordCount, which is what lets this test
        ' skip the wrapper element entirely for zero rows.
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            m_Write.WriteLine("<ZalverixScheduleFsiAy2014>")
            While rs1.EOF = False
                m_Write.WriteLine("<ScheduleFsiAy2014>")


                ' SecurityElement.Escape turns characters such as < and & into entities; appending
                ' "" turns a null field into an empty string first.
                m_Write.WriteLine("<CountryName>" & System.Security.SecurityElement.Escape(rs1.Fields("name_bank").Value & "") & "</CountryName>")

                m_Write.WriteLine("<CountryCode>" & System.Security.SecurityElement.Escape(rs1.Fields("add_bank1").Value & "") & "</CountryCode>")

                m_Write.WriteLine("<TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rs1.Fields("add_bank2").Value & "") & "</TaxIdentificationNo>")

                ' The four income heads below share one pattern. The head's own column decides
                ' whether figures are written. Tax paid, tax payable and relief come from the same
                ' rate_intt and last_amt columns in every head.
                m_Write.WriteLine("<IncFromHP>")
                ' Val reads the leading number of the text and returns 0 for empty or non-numeric
                ' input, so a null or blank amount takes the all-zero branch.
                If Val(rs1.Fields("nat_payment").Value & "") > 0 Then
                    m_Write.WriteLine("<IncFrmOutsideInd>" & Val(rs1.Fields("nat_payment").Value & "") & "</IncFrmOutsideInd>")
                    m_Write.WriteLine("<TaxPaidOutsideInd>" & Val(rs1.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    ' Subtraction binds tighter than the & concatenation, so the difference is
                    ' computed before it joins the tags; rate_intt 5000 and last_amt 3000 give
                    ' <TaxPayableinInd>2000</TaxPayableinInd>.
                    m_Write.WriteLine("<TaxPayableinInd>" & Val(rs1.Fields("rate_intt").Value & "") - Val(rs1.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & Val(rs1.Fields("last_amt").Value & "") & "</TaxReliefinInd>")

                    ' The state column's text is written unescaped when present; when it is empty,
                    ' the literal "a" is written instead.
                    If rs1.Fields("state").Value & "" <> "" Then
                        m_Write.WriteLine("<DTAAReliefUs90or90A>" & rs1.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        m_Write.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    ' When the head's amount is zero or negative, all four figures are written as
                    ' 0 and no DTAAReliefUs90or90A element is emitted.
                    m_Write.WriteLine("<IncFrmOutsideInd>" & CDbl(0).ToString & "</IncFrmOutsideInd>")
                    m_Write.WriteLine("<TaxPaidOutsideInd>" & CDbl(0).ToString & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & CDbl(0).ToString & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & CDbl(0).ToString & "</TaxReliefinInd>")
                End If
                m_Write.WriteLine("</IncFromHP>")

                m_Write.WriteLine("<IncFromBusiness>")
                ' The business head is keyed on fig_tot1 and follows the same pattern as the
                ' house-property head above.
                If Val(rs1.Fields("fig_tot1").Value & "") > 0 Then
                    m_Write.WriteLine("<IncFrmOutsideInd>" & Val(rs1.Fields("fig_tot1").Value & "") & "</IncFrmOutsideInd>")

                    m_Write.WriteLine("<TaxPaidOutsideInd>" & Val(rs1.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & Val(rs1.Fields("rate_intt").Value & "") - Val(rs1.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & Val(rs1.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs1.Fields("state").Value & "" <> "" Then
                        m_Write.WriteLine("<DTAAReliefUs90or90A>" & rs1.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        m_Write.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    m_Write.WriteLine("<IncFrmOutsideInd>" & CDbl(0).ToString & "</IncFrmOutsideInd>")
                    m_Write.WriteLine("<TaxPaidOutsideInd>" & CDbl(0).ToString & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & CDbl(0).ToString & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & CDbl(0).ToString & "</TaxReliefinInd>")
                End If
                m_Write.WriteLine("</IncFromBusiness>")

                m_Write.WriteLine("<IncCapGain>")
                ' The capital-gain head is keyed on fig_tot2.
                If Val(rs1.Fields("fig_tot2").Value & "") > 0 Then
                    m_Write.WriteLine("<IncFrmOutsideInd>" & Val(rs1.Fields("fig_tot2").Value & "") & "</IncFrmOutsideInd>")

                    m_Write.WriteLine("<TaxPaidOutsideInd>" & Val(rs1.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & Val(rs1.Fields("rate_intt").Value & "") - Val(rs1.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & Val(rs1.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs1.Fields("state").Value & "" <> "" Then
                        m_Write.WriteLine("<DTAAReliefUs90or90A>" & rs1.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        m_Write.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    m_Write.WriteLine("<IncFrmOutsideInd>" & CDbl(0).ToString & "</IncFrmOutsideInd>")
                    m_Write.WriteLine("<TaxPaidOutsideInd>" & CDbl(0).ToString & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & CDbl(0).ToString & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & CDbl(0).ToString & "</TaxReliefinInd>")
                End If
                m_Write.WriteLine("</IncCapGain>")

                m_Write.WriteLine("<IncOthSrc>")
                ' The other-sources head is keyed on the circle column.
                If Val(rs1.Fields("circle").Value & "") > 0 Then
                    m_Write.WriteLine("<IncFrmOutsideInd>" & Val(rs1.Fields("circle").Value & "") & "</IncFrmOutsideInd>")

                    m_Write.WriteLine("<TaxPaidOutsideInd>" & Val(rs1.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & Val(rs1.Fields("rate_intt").Value & "") - Val(rs1.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & Val(rs1.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                    If rs1.Fields("state").Value & "" <> "" Then
                        m_Write.WriteLine("<DTAAReliefUs90or90A>" & rs1.Fields("state").Value & "" & "</DTAAReliefUs90or90A>")
                    Else
                        m_Write.WriteLine("<DTAAReliefUs90or90A>a</DTAAReliefUs90or90A>")
                    End If
                Else
                    m_Write.WriteLine("<IncFrmOutsideInd>" & CDbl(0).ToString & "</IncFrmOutsideInd>")
                    m_Write.WriteLine("<TaxPaidOutsideInd>" & CDbl(0).ToString & "</TaxPaidOutsideInd>")
                    m_Write.WriteLine("<TaxPayableinInd>" & CDbl(0).ToString & "</TaxPayableinInd>")
                    m_Write.WriteLine("<TaxReliefinInd>" & CDbl(0).ToString & "</TaxReliefinInd>")
                End If
                m_Write.WriteLine("</IncOthSrc>")

                ' The country total takes its income from amt_recd rather than summing the four
                ' heads. Its tax figures repeat the same rate_intt and last_amt values and are
                ' written whatever the amounts are.
                m_Write.WriteLine("<TotalCountryWise>")
                m_Write.WriteLine("<IncFrmOutsideInd>" & Val(rs1.Fields("amt_recd").Value & "") & "</IncFrmOutsideInd>")
                m_Write.WriteLine("<TaxPaidOutsideInd>" & Val(rs1.Fields("rate_intt").Value & "") & "</TaxPaidOutsideInd>")
                m_Write.WriteLine("<TaxPayableinInd>" & Val(rs1.Fields("rate_intt").Value & "") - Val(rs1.Fields("last_amt").Value & "") & "</TaxPayableinInd>")
                m_Write.WriteLine("<TaxReliefinInd>" & Val(rs1.Fields("last_amt").Value & "") & "</TaxReliefinInd>")
                m_Write.WriteLine("</TotalCountryWise>")

                m_Write.WriteLine("</ScheduleFsiAy2014>")
                ' Advancing here is what ends the loop at EOF; every row produces exactly one
                ' ScheduleFsiAy2014 element.
                rs1.MoveNext()
            End While
            m_Write.WriteLine("</ZalverixScheduleFsiAy2014>")
        End If
        rs1.Close()
        rs1 = Nothing
        ' Closing the writer flushes its buffered text and also closes the underlying FileStream,
        ' releasing the "_Dup" file for the next method that appends to it.
        m_Write.Close()
    End Sub
    ''' <summary>
    ''' Writes one Schedule80_IA block with five fixed deduction categories, each taking its amount
    ''' from fig_1 through fig_5 of the first matching row.
    ''' </summary>
    Sub Schedule80IA_2014()
        ' Assigns the class-level fs field, and FileMode.Open requires ClientPath itself to exist
        ' already, or the constructor throws before anything is written.
        fs = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim fs1 As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim m_Write As StreamWriter = New StreamWriter(fs1)

        Dim m_Read As StreamReader = New StreamReader(fs)
        Dim rs290 As ADODB.Recordset
        rs290 = New ADODB.Recordset
        rs290.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the current record is read after Open, so if several ret_Dep1 rows match, only the
        ' first one is used.
        rs290.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs290.RecordCount > 0 Then
            m_Write.WriteLine("<Schedule80_IA>")
            ' The section code and each category code below are fixed literals; only the
            ' DeductAmountSec80 amounts come from the database.
            m_Write.WriteLine(" <Sch80SectionCode>80-IA</Sch80SectionCode>")
            m_Write.WriteLine(" <DeductUs80_IA_4_i>")
            m_Write.WriteLine("  <Sch80LocOrDescCode>INFRAFAC</Sch80LocOrDescCode>")
            m_Write.WriteLine("  <Sch80DeductAmtDtls>")
            ' A null or non-numeric fig_1 becomes 0 through Val, so every category element is
            ' always written once the row exists.
            m_Write.WriteLine("  <DeductAmountSec80>" & Val(rs290.Fields("fig_1").Value & "") & "</DeductAmountSec80>")
            m_Write.WriteLine("  </Sch80DeductAmtDtls>")
            m_Write.WriteLine(" </DeductUs80_IA_4_i>")
            m_Write.WriteLine(" <DeductUs80_IA_4_ii>")
            m_Write.WriteLine("  <Sch80LocOrDescCode>TEECOM</Sch80LocOrDescCode>")
            m_Write.WriteLine("  <Sch80DeductAmtDtls>")
            m_Write.WriteLine("  <DeductAmountSec80>" & Val(rs290.Fields("fig_2").Value & "") & "</DeductAmountSec80>")
            m_Write.WriteLine("  </Sch80DeductAmtDtls>")
            m_Write.WriteLine(" </DeductUs80_IA_4_ii>")
            m_Write.WriteLine(" <DeductUs80_IA_4_iii>")
            m_Write.WriteLine("  <Sch80LocOrDescCode>INDSTRL_PARK_SEZ</Sch80LocOrDescCode>")
            m_Write.WriteLine("  <Sch80DeductAmtDtls>")
            m_Write.WriteLine("  <DeductAmountSec80>" & Val(rs290.Fields("fig_3").Value & "") & "</DeductAmountSec80>")
            m_Write.WriteLine("  </Sch80DeductAmtDtls>")
            m_Write.WriteLine(" </DeductUs80_IA_4_iii>")
            m_Write.WriteLine(" <DeductUs80_IA_4_iv>")
            m_Write.WriteLine("  <Sch80LocOrDescCode>POWER</Sch80LocOrDescCode>")
            m_Write.WriteLine("  <Sch80DeductAmtDtls>")
            m_Write.WriteLine("  <DeductAmountSec80>" & Val(rs290.Fields("fig_4").Value & "") & "</DeductAmountSec80>")
            m_Write.WriteLine("  </Sch80DeductAmtDtls>")
            m_Write.WriteLine(" </DeductUs80_IA_4_iv>")
            m_Write.WriteLine(" <DeductUs80_IA_4_v>")
            m_Write.WriteLine("  <Sch80LocOrDescCode>REVIVAL_POWER_PLNT</Sch80LocOrDescCode>")
            m_Write.WriteLine("  <Sch80DeductAmtDtls>")
            m_Write.WriteLine("  <DeductAmountSec80>" & Val(rs290.Fields("fig_5").Value & "") & "</DeductAmountSec80>")
            m_Write.WriteLine("  </Sch80DeductAmtDtls>")
            m_Write.WriteLine(" </DeductUs80_IA_4_v>")

            Dim TotSchedule80_GG As Double
            ' The total is read from fig_6 as stored, not computed from fig_1 to fig_5; a stored
            ' total of 700 is written as 700 even if the five amounts sum to something else.
            TotSchedule80_GG = Val(rs290.Fields("fig_6").Value & "")
            m_Write.WriteLine(" <TotSchedule80_IA>" & TotSchedule80_GG & "</TotSchedule80_IA>")
            m_Write.WriteLine("</Schedule80_IA>")
        End If

        ' Closing the reader also closes the fs stream it wraps, releasing ClientPath.
        m_Read.Close()
        ' Closing this writer flushes the fragment into the "_Dup" file and closes fs1.
        m_Write.Close()
        rs290.Close()
        rs290 = Nothing
    End Sub
End Class
