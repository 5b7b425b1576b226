' Rewrites the XML file at ClientPath in place, choosing the layout from the first four characters
' of mdMain.GlYear: each line is copied into a _Dup file with tags renamed and namespace prefixes
' changed, and that file then replaces the original. A block opened by the DeductUndChapVIA tag is
' written twice. The first copy uses the UsrDeductUndChapVIA name and amounts rebuilt from efile
' rows and the GL totals. The second copy is replayed from the lines collected in ComboBox1 under
' the original name. Section 80D, 80U, 80DD and 80DDB entries gain extra elements by year, and
' from 2020 a seventh-proviso group follows the ReturnFileSec section.
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The method below uses this as an ordered list buffer: each deduction-block line is added as
    ''' it passes, and the list is written back out when the closing tag is reached.
    ''' </summary>
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

#Region " PAN Data "
    ''' <summary>
    ''' Every year test reads the first four characters of mdMain.GlYear, e.g. "2019-20" gives 2019,
    ''' so the same input yields a different layout for each year.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        ' Holds the R139_2020 row; it is opened and closed around each matching ReturnFileSec
        ' line.
        Dim RSReturnRs As New Recordset
        ' A client cursor gives the RecordCount tested below.
        RSReturnRs.CursorLocation = CursorLocationEnum.adUseClient
        ' Reopened for every Section80C line in the block; ADODB will not open a recordset that is
        ' still open, so the Close after that step must stay.
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' FileMode.Open throws when ClientPath does not exist, before any _Dup file is created.
        fs = New FileStream(ClientPath, FileMode.Open)

        ' Create mode replaces any _Dup file already present.
        Dim f As New System.IO.FileStream(ClientPath & "_Dup", FileMode.Create)

        ' A StreamWriter over a stream writes UTF-8 without a byte order mark by default, which
        ' agrees with the encoding declared in the header.
        Dim sw As New System.IO.StreamWriter(f)
        Dim sr As New System.IO.StreamReader(fs)
        Dim line As String
        Dim i As Integer


        ' The first input line is read only to be discarded; the declaration and root element
        ' written below take its place.
        line = sr.ReadLine()

        ' Year 2018, year 2020 onward, and any year below 2020 other than 2018 get different
        ' headers. A blank or non-numeric year gives Val 0 and takes this prefixed branch.
        ' Later lines map ZALVERIX1FORM to ns2 and ITRETURN to ns3 and drop ZALVERIXForm:, which matches
        ' the header written in the other branch.
        If Not Val(Mid(mdMain.GlYear, 1, 4)) = 2018 And Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
            line = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>"
            sw.WriteLine(line)
            line = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
            sw.WriteLine(line)
        Else
            line = "<?xml version=""1.0"" encoding=""UTF-8""?><ns3:ZALVERIX xmlns:ns3=""http://incometaxindiaefiling.gov.in/main"" xmlns=""http://incometaxindiaefiling.gov.in/master"" xmlns:ns2=""http://incometaxindiaefiling.gov.in/ZALVERIX1"">"
            sw.WriteLine(line)
        End If

        ' Drops the second input line too, so the first input line copied to the output is the
        ' third.
        line = sr.ReadLine()


        ' Each outer pass handles one input line; the Do block runs once, except that Continue Do
        ' from the deduction block restarts it with a fresh line.
        While sr.Peek > -1
            Do
                line = sr.ReadLine()


                ' From 2019 the acknowledgement and original-filing-date tags are renamed; earlier
                ' years keep the input names.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                    line = Replace(line, "AckNoOriginalReturn", "ReceiptNo")
                    line = Replace(line, "DefRetOrigRetFiledDate", "OrigRetFiledDate")
                End If
                ' Applies to every line, so the input must still hold the names without the
                ' ZALVERIX1_ prefix.
                line = Replace(line, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")

                line = Replace(line, "TaxComputation", "ZALVERIX1_TaxComputation")
                ' An input <ZALVERIXForm:DeductUndChapVIA> becomes
                ' <ZALVERIXForm:UsrDeductUndChapVIA>, which is what the block test below looks
                ' for.
                line = Replace(line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                ' The file must use the ZALVERIXForm: prefix, and the tag must be alone on its line
                ' after trimming, or the block is copied through unchanged.
                If Trim(line) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                    ' Each pass rewrites and writes the current line, then reads the next one at
                    ' the bottom and inspects it before the following pass writes it; running out
                    ' of input ends the loop.
                    While sr.Peek > -1

                        ' Matches only because the closing tag read on the previous pass had
                        ' DeductUndChapVIA turned into UsrDeductUndChapVIA at the bottom of the
                        ' loop.
                        If Trim(line) = "</ZALVERIXForm:UsrDeductUndChapVIA>" Then
                            If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                                line = Replace(line, "ZALVERIXForm:", "")
                            End If
                            ComboBox1.Items.Add(line)
                            sw.WriteLine(line)
                            ' Items were collected before the Section80C, total and 80CCD
                            ' rewrites, and Section80D lines in their input form, so this replay
                            ' keeps the input values while the copy already written holds the
                            ' recomputed ones.
                            For i = 0 To ComboBox1.Items.Count - 1
                                sw.WriteLine(Replace(ComboBox1.Items(i), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                            Next
                            ' Continue Do skips Exit Do and the outer WriteLine, so the closing
                            ' tag is not written again; the Do body then reads the line after the
                            ' block.
                            Continue Do
                        End If

                        ' For 2018 and from 2020 the line takes the unprefixed form used by the
                        ' ns2/ns3 header; 2019 and years before 2018 keep the prefixes.
                        If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                            line = Replace(line, "ZALVERIXForm:", "")
                            line = Replace(line, "ZALVERIX1FORM", "ns2")
                            line = Replace(line, "ITRETURN", "ns3")
                            line = Replace(line, " >", ">")
                        End If
                        ' Lines blanked by the Section80D steps are not collected, though the
                        ' write below still emits them as empty lines.
                        If Not line = "" Then
                            ComboBox1.Items.Add(line)
                        End If

                        ' The trailing > keeps Section80CCC or Section80CCD tags from matching;
                        ' the line is replaced by the T80C row's txt1 value and left alone when no
                        ' row exists.
                        If Not InStr(1, line, "Section80C>") = 0 Then
                            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T80C'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs.RecordCount > 0 Then
                                If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                                    line = "        <Section80C>" & rs.Fields("txt1").Value & "" & "</Section80C>"
                                Else
                                    line = "        <ZALVERIXForm:Section80C>" & rs.Fields("txt1").Value & "" & "</ZALVERIXForm:Section80C>"
                                End If
                                ' Swaps the old 80C amount for the stored one, e.g. GLTOT6A
                                ' 150000, GL80COld 100000 and txt1 120000 give 170000. Each
                                ' Section80C line repeats this, and it must precede
                                ' TotalChapVIADeductions for the total to include it.
                                GLTOT6A = GLTOT6A - GL80COld + Val(rs.Fields("txt1").Value & "")
                            End If
                            rs.Close()


                        End If

                        ' The whole line is replaced by GLTOT6A formatted with no digit grouping
                        ' or decimals.
                        If Not InStr(1, line, "TotalChapVIADeductions") = 0 Then
                            If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                                line = "        <TotalChapVIADeductions>" & Format(GLTOT6A, "###0") & "</TotalChapVIADeductions>"
                            Else
                                line = "        <ZALVERIXForm:TotalChapVIADeductions>" & Format(GLTOT6A, "###0") & "</ZALVERIXForm:TotalChapVIADeductions>"
                            End If
                        End If

                        '09.02.2021
                        If Not InStr(1, line, "Section80CCDEmployeeOrSE") = 0 Then
                            ' From 2019 both 80CCD lines take the Gl80CCD1 and Gl80CCD2 totals,
                            ' written with a prefix that the step below strips again from 2020.
                            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                                line = "        <ZALVERIXForm:Section80CCDEmployeeOrSE>" & Format(Gl80CCD1, "###0") & "</ZALVERIXForm:Section80CCDEmployeeOrSE>"
                            End If
                        End If

                        If Not InStr(1, line, "Section80CCDEmployer") = 0 Then
                            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
                                line = "        <ZALVERIXForm:Section80CCDEmployer>" & Format(Gl80CCD2, "###0") & "</ZALVERIXForm:Section80CCDEmployer>"
                            End If
                        End If

                        ' Runs after every rewrite above because those write prefixed tags; it
                        ' removes them from 2020 onward.
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then

                            line = Replace(line, "ZALVERIXForm:", "")

                        End If

                        sw.WriteLine(line)
                        ' Reads one line ahead. The checks below act on this raw line, which
                        ' skipped the renames at the top, so anything they write lands before it;
                        ' the line itself is written on the next pass.
                        line = sr.ReadLine() 'for 80G line
                        ' For 2018 the Section80D line becomes a Section80DHealthInsPremium group
                        ' with the category if set, the amount under the Usr name and zero medical
                        ' and check-up amounts; the input line, unprefixed, goes only into
                        ' ComboBox1.
                        If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 And Not InStr(1, line, "Section80D>") = 0 Then
                            sw.WriteLine("<Section80DHealthInsPremium>")
                            If GL80D_CAT <> "" Then
                                sw.WriteLine("<HealthInsurancePremium>" & GL80D_CAT & "</HealthInsurancePremium>")
                            End If
                            sw.WriteLine(Replace(line, "ZALVERIXForm:Section80D", "Sec80DHealthInsurancePremiumUsr"))
                            sw.WriteLine("<Sec80DMedicalExpenditureUsr>0</Sec80DMedicalExpenditureUsr>")
                            sw.WriteLine("<Sec80DPreventiveHealthCheckUpUsr>0</Sec80DPreventiveHealthCheckUpUsr>")
                            sw.WriteLine("</Section80DHealthInsPremium>")
                            line = Replace(line, "ZALVERIXForm:", "")
                            ComboBox1.Items.Add(line)
                            ' Clearing the line keeps it out of ComboBox1 and makes the next pass
                            ' write an empty line instead.
                            line = ""
                        End If
                        ' 2019 keeps the ZALVERIXForm: prefix on inserted elements; from 2020 they
                        ' are unprefixed.
                        Dim strPrefix As String = "ZALVERIXForm:"
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then

                            strPrefix = ""

                        End If
                        ' For 2019 only; the 80D_PRE row's txt2 holds the check-up amount split
                        ' off from GL80D.
                        If Val(Mid(mdMain.GlYear, 1, 4)) = 2019 And Not InStr(1, line, "Section80D>") = 0 Then
                            sw.WriteLine("<" & strPrefix & "Section80DHealthInsPremium>")
                            Dim rsPre As New Recordset
                            rsPre.CursorLocation = CursorLocationEnum.adUseClient
                            rsPre.Open("select * from efile  where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type =  '80D_PRE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rsPre.RecordCount > 0 Then

                                ComboBox1.Items.Add(Replace(line, "ZALVERIXForm:", strPrefix))

                                If GL80D_CAT <> "" And GL80D - (Val(rsPre.Fields("txt2").Value.ToString & "")) > 0 Then
                                    sw.WriteLine("<" & strPrefix & "HealthInsurancePremium>" & GL80D_CAT & "</" & strPrefix & "HealthInsurancePremium>")
                                End If
                                ' The premium is GL80D minus txt2, e.g. 25000 and 5000 give 20000;
                                ' arithmetic binds tighter than &, so the difference is computed
                                ' before concatenation.
                                line = "<" & strPrefix & "Sec80DHealthInsurancePremiumUsr>" & GL80D - (Val(rsPre.Fields("txt2").Value.ToString & "")) & "</" & strPrefix & "Sec80DHealthInsurancePremiumUsr>"
                                sw.WriteLine(line)
                                sw.WriteLine("<" & strPrefix & "Sec80DMedicalExpenditureUsr>0</" & strPrefix & "Sec80DMedicalExpenditureUsr>")
                                ' The check-up flag appears only for a non-zero txt2; the amount
                                ' element is written either way, 0 included.
                                If Not Val(rsPre.Fields("txt2").Value.ToString & "") = 0 Then
                                    sw.WriteLine("<" & strPrefix & "PreventiveHealthCheckUp>1</" & strPrefix & "PreventiveHealthCheckUp>")
                                End If

                                sw.WriteLine("<" & strPrefix & "Sec80DPreventiveHealthCheckUpUsr>" & Val(rsPre.Fields("txt2").Value.ToString & "") & "</" & strPrefix & "Sec80DPreventiveHealthCheckUpUsr>")
                                sw.WriteLine("</" & strPrefix & "Section80DHealthInsPremium>")
                                line = ""
                            Else
                                ' Without an 80D_PRE row the input amount is carried over under
                                ' the Usr name, with zero medical and check-up amounts.
                                If GL80D_CAT <> "" And GL80D > 0 Then
                                    sw.WriteLine("<" & strPrefix & "HealthInsurancePremium>" & GL80D_CAT & "</" & strPrefix & "HealthInsurancePremium>")
                                End If
                                sw.WriteLine(Replace(line, "ZALVERIXForm:Section80D", strPrefix & "Sec80DHealthInsurancePremiumUsr"))
                                sw.WriteLine("<" & strPrefix & "Sec80DMedicalExpenditureUsr>0</" & strPrefix & "Sec80DMedicalExpenditureUsr>")
                                sw.WriteLine("<" & strPrefix & "Sec80DPreventiveHealthCheckUpUsr>0</" & strPrefix & "Sec80DPreventiveHealthCheckUpUsr>")
                                sw.WriteLine("</" & strPrefix & "Section80DHealthInsPremium>")
                                ComboBox1.Items.Add(Replace(line, "ZALVERIXForm:", strPrefix))
                                line = ""
                            End If
                            rsPre.Close()
                        End If

                        ' The empty branch leaves 2018 and 2019 with nothing here, so
                        ' Section80DUsrType is written only for years before 2018, with the
                        ' prefix.
                        If Not GL80D_CAT = "" And Not InStr(1, line, "Section80D>") = 0 And Val(Mid(mdMain.GlYear, 1, 4)) < 2020 Then
                            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                            Else
                                sw.WriteLine("<" & strPrefix & "Section80DUsrType>" & GL80D_CAT & "</" & strPrefix & "Section80DUsrType>")
                            End If
                        End If

                        ' Each UsrType element goes just before its section line; the trailing >
                        ' keeps Section80DD and Section80DDB from matching each other. Years
                        ' before 2018 get none.
                        If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Then

                            If Not GL80U = "" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 And Not InStr(1, line, "Section80U>") = 0 Then
                                sw.WriteLine("<Section80UUsrType>" & GL80U & "</Section80UUsrType>")
                            End If

                            If Not GL80DD = "" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 And Not InStr(1, line, "Section80DD>") = 0 Then
                                sw.WriteLine("<Section80DDUsrType>" & GL80DD & "</Section80DDUsrType>")
                            End If

                            If Not GL80DDB = "" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 And Not InStr(1, line, "Section80DDB>") = 0 Then
                                sw.WriteLine("<Section80DDBUsrType>" & GL80DDB & "</Section80DDBUsrType>")
                            End If
                        Else
                            ' After 2018 the same elements carry strPrefix: prefixed for 2019,
                            ' plain from 2020.
                            If Val(Mid(mdMain.GlYear, 1, 4)) > 2018 Then

                                If Not GL80U = "" And Val(Mid(mdMain.GlYear, 1, 4)) > 2018 And Not InStr(1, line, "Section80U>") = 0 Then
                                    sw.WriteLine("<" & strPrefix & "Section80UUsrType>" & GL80U & "</" & strPrefix & "Section80UUsrType>")
                                End If

                                If Not GL80DD = "" And Val(Mid(mdMain.GlYear, 1, 4)) > 2018 And Not InStr(1, line, "Section80DD>") = 0 Then
                                    sw.WriteLine("<" & strPrefix & "Section80DDUsrType>" & GL80DD & "</" & strPrefix & "Section80DDUsrType>")
                                End If

                                If Not GL80DDB = "" And Val(Mid(mdMain.GlYear, 1, 4)) > 2018 And Not InStr(1, line, "Section80DDB>") = 0 Then
                                    sw.WriteLine("<" & strPrefix & "Section80DDBUsrType>" & GL80DDB & "</" & strPrefix & "Section80DDBUsrType>")
                                End If

                            End If
                        End If
                        ' Raw lines read above skipped the renames at the top, so this rename is
                        ' what lets a closing DeductUndChapVIA tag match the end-of-block test on
                        ' the next pass.
                        line = Replace(line, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End While
                End If
                ' Reached for every line outside the block, and when the block loop runs out of
                ' input.
                Exit Do
            Loop

            ' Same prefix rewrite as inside the block, applied to lines outside it.
            If Val(Mid(mdMain.GlYear, 1, 4)) = 2018 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 Then
                line = Replace(line, "ZALVERIXForm:", "")
                line = Replace(line, "ZALVERIX1FORM", "ns2")
                line = Replace(line, "ITRETURN", "ns3")
                line = Replace(line, " >", ">")
            End If
            sw.WriteLine(line)

            ' Tested after the prefix removal, so an input </ZALVERIXForm:ReturnFileSec> also
            ' matches from 2020.
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2020 And Not InStr(1, line, "</ReturnFileSec>") = 0 Then
                RSReturnRs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R139_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If RSReturnRs.RecordCount > 0 Then
                    sw.WriteLine("<SeventhProvisio139>" & RSReturnRs.Fields("txt1").Value.ToString & "</SeventhProvisio139>")
                    ' The three flag and amount pairs appear only when txt1 is Y. Each amount
                    ' (num2, num3, num4) is written only when its flag txt2, txt3 or txt4 is
                    ' exactly Y, so N or blank writes the flag alone.
                    If RSReturnRs.Fields("txt1").Value.ToString = "Y" Then
                        sw.WriteLine("<DepAmtAggAmtExcd1CrPrYrFlg>" & RSReturnRs.Fields("txt2").Value.ToString & "</DepAmtAggAmtExcd1CrPrYrFlg>")
                        If Not RSReturnRs.Fields("txt2").Value.ToString & "" = "Y" Then
                        Else
                            sw.WriteLine("<AmtSeventhProvisio139i>" & RSReturnRs.Fields("num2").Value.ToString & "</AmtSeventhProvisio139i>")
                        End If

                        sw.WriteLine("<IncrExpAggAmt2LkTrvFrgnCntryFlg>" & RSReturnRs.Fields("txt3").Value.ToString & "</IncrExpAggAmt2LkTrvFrgnCntryFlg>")
                        If Not RSReturnRs.Fields("txt3").Value.ToString & "" = "Y" Then
                        Else
                            sw.WriteLine("<AmtSeventhProvisio139ii>" & RSReturnRs.Fields("num3").Value.ToString & "</AmtSeventhProvisio139ii>")
                        End If

                        sw.WriteLine("<IncrExpAggAmt1LkElctrctyPrYrFlg>" & RSReturnRs.Fields("txt4").Value.ToString & "</IncrExpAggAmt1LkElctrctyPrYrFlg>")
                        If Not RSReturnRs.Fields("txt4").Value.ToString & "" = "Y" Then
                        Else
                            sw.WriteLine("<AmtSeventhProvisio139iii>" & RSReturnRs.Fields("num4").Value.ToString & "</AmtSeventhProvisio139iii>")
                        End If
                    End If
                End If
                RSReturnRs.Close()

            End If
        End While
        ' Closing the reader also closes fs and frees ClientPath for the overwrite below; closing
        ' the writer flushes the last lines into _Dup.
        sr.Close()
        sw.Close()


        Dim phycll As New System.IO.FileInfo(ClientPath & "_Dup")
        Dim phycll1 As System.IO.FileInfo
        ' Overwrite True replaces the original, and deleting _Dup afterwards leaves only the
        ' rewritten file.
        phycll1 = phycll.CopyTo(ClientPath, True)
        phycll.Delete()

    End Sub


#End Region
End Class
