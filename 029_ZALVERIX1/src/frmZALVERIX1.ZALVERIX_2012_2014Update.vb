' Rewrites an e-filing XML return file in place for three year formats. Each routine reads
' ClientPath line by line through the shared fs field, writes a new XML declaration and root
' element in place of the input's first two lines, renames tags on the remaining lines, and writes
' the result to ClientPath plus "_Dup". The 2013 and 2014-update routines also write the block
' wrapped in UsrDeductUndChapVIA (renamed from DeductUndChapVIA) a second time under its original
' name, using ComboBox1's items as a line buffer. The 2014-update routine also fills deduction
' values and extra elements from the efile table over con, keyed by Glcode and chosen by the year
' in GlYear. Each routine ends by copying the temporary file over ClientPath and deleting it.
Imports ADODB

Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

#Region "Generate XML ZALVERIX 2014 Update"
    ''' <summary>
    ''' Transforms the file for years picked by GlYear: the first four characters read as a number,
    ''' so a value starting "2019" gives 2019. Tag renames, deduction values and extra elements all
    ''' depend on that number.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014_Update()


        ' rsTemp serves the R139_2020 lookup and rsTempE the T80C lookup. A client-side cursor
        ' makes RecordCount a real count, which the "> 0" checks rely on.
        Dim rsTemp As New Recordset
        rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rsTempE As New Recordset
        rsTempE.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' fs is a form-level field. It is opened here and released only through sr.Close at the
        ' end.
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        ' Create truncates any "_Dup" file left from an earlier run, so output never mixes with
        ' old content.
        Dim fsTemp As New System.IO.FileStream(ClientPath + "_Dup",
                                               IO.FileMode.Create)
        Dim sw As New System.IO.StreamWriter(fsTemp)

        Dim sr As New System.IO.StreamReader(fs)
        Dim vData As String
        ' Reads the input's first line only to skip it; the fixed declaration below replaces it.
        vData = sr.ReadLine
        vData = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>"
        sw.WriteLine(vData)
        vData = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        sw.WriteLine(vData)
        ' Skips the input's root element line, already replaced by the root written above.
        vData = sr.ReadLine
        ' Peek returns -1 at end of stream, so the last line is read and handled before the loop
        ' stops.
        Do While sr.Peek > -1
            vData = sr.ReadLine
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                vData = Replace(vData, "AckNoOriginalReturn", "ReceiptNo")
                vData = Replace(vData, "DefRetOrigRetFiledDate", "OrigRetFiledDate")
            End If

            vData = Replace(vData, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            vData = Replace(vData, "TaxComputation", "ZALVERIX1_TaxComputation")

            ' Renaming the tag lets the opening line match the check below exactly once trimmed.
            vData = Replace(vData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(vData) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                While sr.Peek > -1
                    ' At the closing tag the buffered block is replayed with the Usr prefix
                    ' removed. The file then holds the block twice, first as UsrDeductUndChapVIA
                    ' and then as DeductUndChapVIA.
                    If Trim(vData) = "</ZALVERIXForm:UsrDeductUndChapVIA>" Then
                        ComboBox1.Items.Add(vData)
                        sw.WriteLine(vData)
                        For x = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items(x), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        ' Continue Do skips the write at the end of the outer loop, because the
                        ' closing line is already out.
                        Continue Do
                    Else
                        If Val(Mid(GlYear, 1, 4)) = 2018 Or Val(Mid(GlYear, 1, 4)) >= 2020 Then vData = Replace(vData, " >", ">")
                        ' Empty lines, such as the one left after the 80D block below, are written
                        ' but not buffered. Each buffered line is added before the substitutions
                        ' that follow, so the replayed copy keeps the input's original values.
                        If vData <> "" Then
                            ComboBox1.Items.Add(vData)
                        End If
                        If InStr(1, vData, "Section80C>") <> 0 Then
                            ' Single quotes in Glcode are doubled so the code stays inside the SQL
                            ' string literal.
                            rsTempE.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T80C'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rsTempE.RecordCount > 0 Then
                                vData = "        <ZALVERIXForm:Section80C>" & rsTempE.Fields("txt1").Value & "" & "</ZALVERIXForm:Section80C>"
                                ' The total swaps the old 80C amount for the stored one. For
                                ' example, GLTOT6A 150000, GL80COld 100000 and txt1 "120000" give
                                ' 170000.
                                GLTOT6A = GLTOT6A - GL80COld + Val(rsTempE.Fields("txt1").Value & "")
                            End If
                            rsTempE.Close()
                        End If
                        If InStr(1, vData, "TotalChapVIADeductions") <> 0 Then
                            ' Uses GLTOT6A as it stands when this line is reached, so the 80C
                            ' adjustment shows only if Section80C came earlier in the block.
                            ' "###0" prints no separators or decimals.
                            vData = "        <ZALVERIXForm:TotalChapVIADeductions>" & Format(GLTOT6A, "###0") & "</ZALVERIXForm:TotalChapVIADeductions>"
                        End If
                        If InStr(1, vData, "Section80CCDEmployeeOrSE") <> 0 Then
                            If Val(Mid(GlYear, 1, 4)) >= 2019 Then vData = "        <ZALVERIXForm:Section80CCDEmployeeOrSE>" & Format(Gl80CCD1, "###0") & "</ZALVERIXForm:Section80CCDEmployeeOrSE>"
                        End If
                        If InStr(1, vData, "Section80CCDEmployer") <> 0 Then
                            If Val(Mid(GlYear, 1, 4)) >= 2019 Then vData = "        <ZALVERIXForm:Section80CCDEmployer>" & Format(Gl80CCD2, "###0") & "</ZALVERIXForm:Section80CCDEmployer>"
                        End If
                        sw.WriteLine(vData)
                        ' Reads ahead, so the checks below act on the next line before it comes
                        ' back round to the top of the inner loop.
                        vData = sr.ReadLine
                        Dim tVar As String
                        tVar = "ZALVERIXForm:"
                        ' For 2019 only, a Section80D line is expanded into a
                        ' Section80DHealthInsPremium group.
                        If Val(Mid(GlYear, 1, 4)) = 2019 And InStr(1, vData, "Section80D>") <> 0 Then
                            sw.WriteLine("<" & tVar & "Section80DHealthInsPremium>")
                            Dim rsT As New Recordset
                            rsT.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                            rsT.Open("select * from efile " &
                              " where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type =  '80D_PRE'", con, CursorTypeEnum.adOpenStatic,
                              LockTypeEnum.adLockOptimistic)
                            If rsT.RecordCount > 0 Then
                                ComboBox1.Items.Add(Replace(vData, "ZALVERIXForm:", tVar))
                                ' txt2 holds the preventive check-up part of GL80D. The category
                                ' is written only when the premium left after removing it is
                                ' positive.
                                If GL80D_CAT <> "" And GL80D - Val((rsT.Fields("txt2").Value).ToString & "") > 0 Then
                                    sw.WriteLine("<" & tVar & "HealthInsurancePremium>" & GL80D_CAT & "</" & tVar & "HealthInsurancePremium>")
                                End If
                                ' For example, GL80D 25000 and txt2 "5000" give a premium of 20000
                                ' here and a check-up amount of 5000 below.
                                vData = "<" & tVar & "Sec80DHealthInsurancePremiumUsr>" & GL80D - Val((rsT.Fields("txt2").Value).ToString & "") & "</" & tVar & "Sec80DHealthInsurancePremiumUsr>"
                                sw.WriteLine(vData)
                                sw.WriteLine("<" & tVar & "Sec80DMedicalExpenditureUsr>0</" & tVar & "Sec80DMedicalExpenditureUsr>")
                                If Val((rsT.Fields("txt2").Value).ToString & "") <> 0 Then
                                    sw.WriteLine("<" & tVar & "PreventiveHealthCheckUp>1</" & tVar & "PreventiveHealthCheckUp>")
                                End If
                                sw.WriteLine("<" & tVar & "Sec80DPreventiveHealthCheckUpUsr>" & Val((rsT.Fields("txt2").Value).ToString & "") & "</" & tVar & "Sec80DPreventiveHealthCheckUpUsr>")
                                sw.WriteLine("</" & tVar & "Section80DHealthInsPremium>")
                                ' Clearing vData keeps the later Section checks from matching this
                                ' line. The next inner pass writes it as an empty line.
                                vData = ""
                            Else
                                If GL80D_CAT <> "" And GL80D > 0 Then sw.WriteLine("<" & tVar & "HealthInsurancePremium>" & GL80D_CAT & "</" & tVar & "HealthInsurancePremium>")
                                ' Replacing the prefixed name renames both the opening and closing
                                ' Section80D tags while keeping the amount between them.
                                sw.WriteLine(Replace(vData, "ZALVERIXForm:Section80D", tVar & "Sec80DHealthInsurancePremiumUsr"))
                                sw.WriteLine("<" & tVar & "Sec80DMedicalExpenditureUsr>0</" & tVar & "Sec80DMedicalExpenditureUsr>")
                                sw.WriteLine("<" & tVar & "Sec80DPreventiveHealthCheckUpUsr>0</" & tVar & "Sec80DPreventiveHealthCheckUpUsr>")
                                sw.WriteLine("</" & tVar & "Section80DHealthInsPremium>")
                                ComboBox1.Items.Add(Replace(vData, "ZALVERIXForm:", tVar))
                                vData = ""
                            End If
                            rsT.Close()
                        End If
                        ' Despite the outer condition, the type tag is written only for years
                        ' before 2018.
                        If GL80D_CAT <> "" And InStr(1, vData, "Section80D>") <> 0 And Val(Mid(GlYear, 1, 4)) < 2020 Then
                            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                                sw.WriteLine("<" & tVar & "Section80DUsrType>" & GL80D_CAT & "</" & tVar & "Section80DUsrType>")
                            End If
                        End If
                        ' In 2018 the UsrType tags carry no ZALVERIXForm prefix. From 2019 on they are
                        ' prefixed.
                        If Val(Mid(GlYear, 1, 4)) = 2018 Then
                            ' Each type tag follows its matching section line and is written only
                            ' when the stored type is non-empty.
                            If GL80U <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, vData, "Section80U>") <> 0 Then
                                sw.WriteLine("<Section80UUsrType>" & GL80U & "</Section80UUsrType>")
                            End If
                            If GL80DD <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, vData, "Section80DD>") <> 0 Then
                                sw.WriteLine("<Section80DDUsrType>" & GL80DD & "</Section80DDUsrType>")
                            End If
                            If GL80DDB <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, vData, "Section80DDB>") <> 0 Then
                                sw.WriteLine("<Section80DDBUsrType>" & GL80DDB & "</Section80DDBUsrType>")
                            End If
                        Else
                            If Val(Mid(GlYear, 1, 4)) > 2018 Then
                                If GL80U <> "" And Val(Mid(GlYear, 1, 4)) > 2018 And InStr(1, vData, "Section80U>") <> 0 Then
                                    sw.WriteLine("<" & tVar & "Section80UUsrType>" & GL80U & "</" & tVar & "Section80UUsrType>")
                                End If
                                If GL80DD <> "" And Val(Mid(GlYear, 1, 4)) > 2018 And InStr(1, vData, "Section80DD>") <> 0 Then
                                    sw.WriteLine("<" & tVar & "Section80DDUsrType>" & GL80DD & "</" & tVar & "Section80DDUsrType>")
                                End If
                                If GL80DDB <> "" And Val(Mid(GlYear, 1, 4)) > 2018 And InStr(1, vData, "Section80DDB>") <> 0 Then
                                    sw.WriteLine("<" & tVar & "Section80DDBUsrType>" & GL80DDB & "</" & tVar & "Section80DDBUsrType>")
                                End If
                            End If
                        End If

                        ' Renames the freshly read line as at the outer rename, so the closing tag
                        ' can match on the next pass.
                        vData = Replace(vData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                End While
            End If
            ' Removes a space before ">" in tags for 2018 and for 2020 on, as inside the block.
            If Val(Mid(GlYear, 1, 4)) = 2018 Or Val(Mid(GlYear, 1, 4)) >= 2020 Then vData = Replace(vData, " >", ">")
            sw.WriteLine(vData)
            ' From 2020, the seventh-proviso elements are inserted right after the ReturnFileSec
            ' closing tag.
            If Val(Mid(GlYear, 1, 4)) >= 2020 And InStr(1, vData, "</ReturnFileSec>") <> 0 Then
                rsTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and " &
         " type = 'R139_2020'", con, CursorTypeEnum.adOpenStatic,
         LockTypeEnum.adLockOptimistic)
                If rsTemp.RecordCount > 0 Then
                    sw.WriteLine("<SeventhProvisio139>" & (rsTemp.Fields("txt1").Value).ToString & "</SeventhProvisio139>")
                    ' Only a "Y" in txt1 adds the three flag pairs. Each amount (num2, num3, num4)
                    ' appears only when its own flag (txt2, txt3, txt4) is "Y".
                    If (rsTemp.Fields("txt1").Value).ToString = "Y" Then
                        sw.WriteLine("<DepAmtAggAmtExcd1CrPrYrFlg>" & (rsTemp.Fields("txt2").Value).ToString & "</DepAmtAggAmtExcd1CrPrYrFlg>")
                        If (rsTemp.Fields("txt2").Value).ToString & "" = "Y" Then
                            sw.WriteLine("<AmtSeventhProvisio139i>" & (rsTemp.Fields("num2").Value).ToString & "</AmtSeventhProvisio139i>")
                        End If
                        sw.WriteLine("<IncrExpAggAmt2LkTrvFrgnCntryFlg>" & (rsTemp.Fields("txt3").Value).ToString & "</IncrExpAggAmt2LkTrvFrgnCntryFlg>")
                        If (rsTemp.Fields("txt3").Value).ToString & "" = "Y" Then
                            sw.WriteLine("<AmtSeventhProvisio139ii>" & (rsTemp.Fields("num3").Value).ToString & "</AmtSeventhProvisio139ii>")
                        End If
                        sw.WriteLine("<IncrExpAggAmt1LkElctrctyPrYrFlg>" & (rsTemp.Fields("txt4").Value).ToString & "</IncrExpAggAmt1LkElctrctyPrYrFlg>")
                        If (rsTemp.Fields("txt4").Value).ToString & "" = "Y" Then
                            sw.WriteLine("<AmtSeventhProvisio139iii>" & (rsTemp.Fields("num4").Value).ToString & "</AmtSeventhProvisio139iii>")
                        End If
                    End If
                End If
                rsTemp.Close()
            End If
        Loop

        ' Both streams must be closed before the copy, so the writer's buffer is flushed and
        ' ClientPath is no longer held open.
        sr.Close()
        sw.Close()
        Dim sourceFile As New System.IO.FileInfo(ClientPath + "_Dup")
        Dim destinationFile As System.IO.FileInfo
        ' Overwrite is true, so the rewritten content replaces the input file.
        destinationFile = sourceFile.CopyTo(ClientPath, True)
        sourceFile.Delete()
    End Sub

    ''' <summary>
    ''' Applies the 2013 layout: an ISO-8859-1 declaration, a root naming ZALVERIXMain13.xsd, the
    ''' two renames, and the doubled deduction block with no value changes.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()


        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim fsTemp As New System.IO.FileStream(ClientPath + "_Dup",
                                               IO.FileMode.Create)
        ' The writer uses ISO-8859-1 so the bytes written match the encoding the declaration
        ' states.
        Dim sw As New System.IO.StreamWriter(fsTemp, System.Text.Encoding.GetEncoding("ISO-8859-1"))

        Dim sr As New System.IO.StreamReader(fs)
        Dim vData As String
        ' The input's first line is skipped here, and its root line below, both replaced by the
        ' fixed text.
        vData = sr.ReadLine
        vData = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        sw.WriteLine(vData)
        vData = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd"">"
        sw.WriteLine(vData)
        vData = sr.ReadLine
        Do While sr.Peek > -1
            vData = sr.ReadLine

            vData = Replace(vData, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            vData = Replace(vData, "TaxComputation", "ZALVERIX1_TaxComputation")

            vData = Replace(vData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            ' Enters buffering for the renamed deduction block, as in the 2014 routine but without
            ' year checks or database lookups.
            If Trim(vData) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                While sr.Peek > -1
                    ' At the closing tag every buffered line is written again with "Usr" removed
                    ' from the tag name. Continue Do then avoids writing the closing line twice.
                    If Trim(vData) = "</ZALVERIXForm:UsrDeductUndChapVIA>" Then
                        sw.WriteLine(vData)
                        ComboBox1.Items.Add(vData)
                        For x = 0 To ComboBox1.Items.Count - 1
                            sw.WriteLine(Replace(ComboBox1.Items(x), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        Continue Do
                    Else
                        ' Each inner line is written, then buffered, then the next line is read
                        ' and renamed so its closing tag can be recognised.
                        sw.WriteLine(vData)
                        ComboBox1.Items.Add(vData)
                        vData = sr.ReadLine
                        vData = Replace(vData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    End If
                End While
            End If
            ' Lines outside the deduction block pass through with only the renames applied.
            sw.WriteLine(vData)
        Loop

        sr.Close()
        sw.Close()
        Dim sourceFile As New System.IO.FileInfo(ClientPath + "_Dup")
        Dim destinationFile As System.IO.FileInfo
        destinationFile = sourceFile.CopyTo(ClientPath, True)
        sourceFile.Delete()
    End Sub

    ''' <summary>
    ''' Applies the 2012 layout: a UTF-8 declaration, a root naming ZALVERIXMain12.xsd, and only the
    ''' IncomeDeductions and TaxComputation renames on every later line.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()


        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)

        Dim fsTemp As New System.IO.FileStream(ClientPath + "_Dup",
                                               IO.FileMode.Create)
        Dim sw As New System.IO.StreamWriter(fsTemp)

        Dim sr As New System.IO.StreamReader(fs)
        Dim vData As String
        ' As in the other routines, the input's first two lines are skipped and replaced by the
        ' fixed declaration and root.
        vData = sr.ReadLine
        vData = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        sw.WriteLine(vData)
        vData = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain12.xsd"">"
        sw.WriteLine(vData)
        vData = sr.ReadLine
        Do While sr.Peek > -1
            vData = sr.ReadLine
            vData = Replace(vData, "IncomeDeductions", "ZALVERIX1_IncomeDeductions")
            vData = Replace(vData, "TaxComputation", "ZALVERIX1_TaxComputation")
            sw.WriteLine(vData)
        Loop

        ' Closing the reader also closes fs, which the copy below needs before it can overwrite
        ' ClientPath.
        sr.Close()
        sw.Close()
        Dim sourceFile As New System.IO.FileInfo(ClientPath + "_Dup")
        Dim destinationFile As System.IO.FileInfo
        ' The temporary file replaces the input and is then deleted, leaving only the rewritten
        ' ClientPath.
        destinationFile = sourceFile.CopyTo(ClientPath, True)
        sourceFile.Delete()
    End Sub
#End Region
End Class
