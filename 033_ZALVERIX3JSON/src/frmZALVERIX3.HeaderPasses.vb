' Builds and rewrites an XML return file at ClientPath, using ClientPath & "_Dup" as the scratch
' file. FillSchPTI, Sal_Allow and edfunGeneral_BAL append fragments to _Dup without touching
' ClientPath. The first two take their fragments from efile rows for Glcode over Connection2. The
' whole-file passes read ClientPath line by line and write transformed lines to _Dup, then copy
' _Dup over ClientPath and delete it. One of the root-writing passes (edfunGeneral_ZALVERIX,
' _2008, _2011, _2012, _2014) prefixes every tag, leaving closing tags as "<ZALVERIXForm:/Tag>",
' so edfunGeneral_ZALVERIX1 has to run on the result afterwards. All passes share the
' _sourceStream field, and edfunGeneral_ZALVERIX_2014 also reads Glyear and the GL* totals and
' categories.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Math
Imports VB = Microsoft.VisualBasic


Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used by edfunGeneral_ZALVERIX_2014 as an in-memory buffer of the lines inside the
    ''' UsrDeductUndChapVIA block, so the block can be written a second time under its original
    ''' name.
    ''' </summary>
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox


    ''' <summary>
    ''' Appends each SCHPTI row's txtmem text, trimmed, as one line of _Dup. FileMode.Append creates
    ''' the file if it is missing, so no rows leaves at most an empty file.
    ''' </summary>
    Private Sub FillSchPTI()

        Dim fsO As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim F2 As New StreamWriter(fsO)

        Dim strline As String
        strline = ""
        Dim rsCode As New ADODB.Recordset
        rsCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Quotes in Glcode are doubled so the literal stays closed. val(num1) sorts numerically,
        ' so a row with num1 "10" comes after "9", not after "1".
        rsCode.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='SCHPTI' order by val(num1)", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsCode.RecordCount > 0 Then

            rsCode.MoveFirst()
            Do While Not rsCode.EOF
                F2.WriteLine(Trim(rsCode!txtmem.Value & ""))
                rsCode.MoveNext()
            Loop

        End If
        rsCode.Close()
        F2.Close()
    End Sub
    ''' <summary>
    ''' Writes one AllwncExemptUs10Dtls element per non-Exempt SCHS_2018 row that is either an
    ''' MAllow row or has one of the five 10(10...) section codes. All of them are wrapped in a
    ''' single AllwncExemptUs10 element.
    ''' </summary>
    Private Sub Sal_Allow()

        Dim tottax As Double = 0
        Dim fsO As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim F2 As New StreamWriter(fsO)
        Dim strline As String
        strline = ""
        Dim rsCode As New ADODB.Recordset
        rsCode.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim chk = False

        rsCode.Open("select * from efile where txt4<>'Exempt' and (txt5='MAllow' or  txt1='10(10B)' or  txt1='10(10)' or  txt1='10(10A)' or  txt1='10(10C)' or  txt1='10(10AA)' ) and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHS_2018'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The wrapper is only opened when there is at least one row, so no empty AllwncExemptUs10
        ' element is written.
        If rsCode.RecordCount > 0 Then
            strline = "<AllwncExemptUs10>"
            F2.WriteLine(strline)
            rsCode.MoveFirst()
            Do While Not rsCode.EOF
                strline = "<AllwncExemptUs10Dtls>"
                F2.WriteLine(strline)
                ' A txt1 of "10(10B)" is written as "10(10B)(i)"; the other codes go through
                ' unchanged.
                strline = "<SalNatureDesc>" & Replace(rsCode!txt1.Value, "10(10B)", "10(10B)(i)") & "</SalNatureDesc>"
                F2.WriteLine(strline)
                ' Only "OTH" rows carry a free-text nature. SecurityElement.Escape turns
                ' characters such as & and < in it into XML entities.
                If rsCode!txt1.Value = "OTH" Then strline = "<SalOthNatOfInc>" & System.Security.SecurityElement.Escape(rsCode!txt2.Value & "") & "</SalOthNatOfInc>" : F2.WriteLine(strline)
                strline = "<SalOthAmount>" & rsCode!txt3.Value & "</SalOthAmount>"
                F2.WriteLine(strline)
                strline = "</AllwncExemptUs10Dtls>"
                F2.WriteLine(strline)
                tottax = tottax + Val(rsCode!txt3.Value & "")
                rsCode.MoveNext()
            Loop
            strline = "</AllwncExemptUs10>"
            F2.WriteLine(strline)
        End If


        rsCode.Close()
        F2.Close()
    End Sub
    ''' <summary>
    ''' Finds the first &lt;TaxPaid&gt; line (case-insensitive) whose next line contains StartStr,
    ''' appends that next line to _Dup and stops. If nothing matches, _Dup gets nothing, and
    ''' ClientPath is never changed.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)
        ' _sourceStream is a form field that every pass reassigns; closing Freader also closes it.
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        While Freader.Peek <> -1
            str = Freader.ReadLine
            If InStr(str, "<TaxPaid>", CompareMethod.Text) <> 0 Then


                ' The line after <TaxPaid> is consumed even when it does not match, so it is never
                ' itself tested for <TaxPaid>.
                str = Freader.ReadLine
                If InStr(str, StartStr, CompareMethod.Text) <> 0 Then
                    fwriter.WriteLine(str) : Exit While

                End If
            End If

        End While
        Freader.Close()
        fwriter.Close()
    End Sub

    ''' <summary>
    ''' Second pass over the output of a prefixing pass: it fixes the root closing tag and the
    ''' per-form prefixes, then turns every "&lt;ZALVERIXForm:/" into "&lt;/ZALVERIXForm:", and
    ''' finally replaces ClientPath with the result.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        ' _Dup is opened for appending, so anything still in it from earlier appends ends up ahead
        ' of these lines when it is copied over ClientPath.
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        While Freader.Peek <> -1
            str = Freader.ReadLine
            ' Matches are exact, leading spaces included. A source line that was exactly
            ' "</ZALVERIX>" arrives here as "<ZALVERIXForm:/ZALVERIX>" and becomes the ITRETURN
            ' root close.
            If str = "<ZALVERIXForm:/ZALVERIX>" Then str = "</ITRETURN:ZALVERIX>"
            ' The ZALVERIX3 and ZALVERIX2 form elements get their own prefixes instead of the
            ' generic ZALVERIXForm one.
            If str = "  <ZALVERIXForm:ZALVERIX3>" Then str = "  <ZALVERIX3FORM:ZALVERIX3>"

            If str = "  <ZALVERIXForm:/ZALVERIX3>" Then str = "  </ZALVERIX3FORM:ZALVERIX3>"

            If str = "  <ZALVERIXForm:ZALVERIX2>" Then str = "  <ZALVERIX2FORM:ZALVERIX2>"

            If str = "  <ZALVERIXForm:/ZALVERIX2>" Then str = "  </ZALVERIX2FORM:ZALVERIX2>"


            ' Closing tags left as "<ZALVERIXForm:/X>" by the earlier prefixing pass are turned into
            ' "</ZALVERIXForm:X>".
            fwriter.WriteLine(Replace(str, "<ZALVERIXForm:/", "</ZALVERIXForm:"))


        End While
        Freader.Close()
        fwriter.Close()

        ' The rewritten file replaces ClientPath and the scratch file is removed, so the next pass
        ' starts with no _Dup.
        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()

    End Sub

    ''' <summary>
    ''' Keeps the source's first line, swaps the second line for a fixed root element that declares
    ''' the namespace prefixes, and prefixes every tag in the remaining lines.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        str = Freader.ReadLine
        fwriter.WriteLine(str)
        str = "<ITRETURN:ZALVERIX xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX3FORM2=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ZALVERIXForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain.xsd"" > "
        fwriter.WriteLine(str)
        ' The source's own second line is read and dropped because the fixed root written above
        ' takes its place.
        str = Freader.ReadLine
        While Freader.Peek <> -1
            str = Freader.ReadLine

            ' Every "<" on the line is prefixed, so "<A>1</A>" becomes
            ' "<ZALVERIXForm:A>1<ZALVERIXForm:/A>"; edfunGeneral_ZALVERIX1 later repairs the
            ' closing half.
            fwriter.WriteLine(Replace(str, "<", "<ZALVERIXForm:"))
        End While
        Freader.Close()
        fwriter.Close()

        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()

    End Sub


    ''' <summary>
    ''' Same as edfunGeneral_ZALVERIX, but its root declares the ZALVERIX1FORM to ZALVERIX4FORM
    ''' prefixes and a different schema file.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        str = Freader.ReadLine
        fwriter.WriteLine(str)

        str = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain08.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "

        fwriter.WriteLine(str)
        str = Freader.ReadLine
        While Freader.Peek <> -1
            str = Freader.ReadLine

            fwriter.WriteLine(Replace(str, "<", "<ZALVERIXForm:"))
        End While
        Freader.Close()
        fwriter.Close()

        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()

    End Sub


    ''' <summary>
    ''' Like edfunGeneral_ZALVERIX_2008, except that the source's first line is discarded and a
    ''' fixed UTF-8 declaration is written instead. The root also declares ZALVERIX4SFORM.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        str = Freader.ReadLine
        str = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"
        fwriter.WriteLine(str)
        str = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIX4SFORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4S"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain11.xsd"">"
        fwriter.WriteLine(str)
        str = Freader.ReadLine
        While Freader.Peek <> -1
            str = Freader.ReadLine

            fwriter.WriteLine(Replace(str, "<", "<ZALVERIXForm:"))
        End While
        Freader.Close()
        fwriter.Close()

        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()

    End Sub

    ''' <summary>
    ''' Same structure as edfunGeneral_ZALVERIX_2011, with a root naming a different schema file and
    ''' no ZALVERIX4SFORM prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()
        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        str = Freader.ReadLine
        str = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"
        fwriter.WriteLine(str)
        str = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain12.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        fwriter.WriteLine(str)

        str = Freader.ReadLine
        While Freader.Peek <> -1
            str = Freader.ReadLine

            fwriter.WriteLine(Replace(str, "<", "<ZALVERIXForm:"))
        End While
        Freader.Close()
        fwriter.Close()

        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()

    End Sub
    ''' <summary>
    ''' Prefixing pass that also writes the chapter VI-A deductions twice: first as
    ''' UsrDeductUndChapVIA, with Section80C, the total and the 80D/80U/80DD/80DDB details adjusted,
    ''' and then as a DeductUndChapVIA copy of the buffered, unadjusted lines.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        ' One recordset is reopened and closed for every Section80C line.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Buffered lines stay in ComboBox1 for the rest of this call.
        ComboBox1.Items.Clear()

        _sourceStream = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fsO As FileStream
        fsO = New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim fwriter As StreamWriter
        fwriter = New StreamWriter(fsO)
        Dim Freader As StreamReader
        Freader = New StreamReader(_sourceStream)
        Dim str As String
        str = Freader.ReadLine
        str = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        fwriter.WriteLine(str)
        ' The first four characters of Glyear are read as the year, so "2019-20" gives 2019.
        ' Before 2017 the root declares ZALVERIX3FORM; from 2017 it declares ZALVERIX2FORM.
        If Val(Mid(Glyear, 1, 4)) < 2017 Then
            str = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        Else
            str = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"

        End If

        fwriter.WriteLine(str)
        ' The second source line is dropped, as in the other root-writing passes.
        str = Freader.ReadLine
        While Freader.Peek <> -1
' Target of the jump made once the UsrDeductUndChapVIA block has been closed and copied.
Label10:
            str = Freader.ReadLine

            ' Every "<" gets the prefix, so closing tags come out as "<ZALVERIXForm:/Tag>". That is why
            ' the checks below compare against that form, and why edfunGeneral_ZALVERIX1 must run
            ' afterwards to turn them into "</ZALVERIXForm:Tag>".
            str = Replace(str, "<", "<ZALVERIXForm:")
            ' Renaming at read time gives the block's opening tag the Usr name that the check
            ' below compares against.
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")

            ' The inner loop consumes the whole block. Each line is written to the Usr block as it
            ' is processed, and its original form is buffered for the copy.
            If Trim(str) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                While Freader.Peek <> -1
                    ' The closing tag only matches because the rename at the bottom of the inner
                    ' loop has been applied to it as well.
                    If Trim(str) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        fwriter.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        ' Each buffered line gets its Usr name removed, so the copy opens and
                        ' closes as DeductUndChapVIA.
                        For l1 = 0 To ComboBox1.Items.Count - 1
                            fwriter.WriteLine(Replace(ComboBox1.Items(l1), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        ' Jumping back reads the next line straight away, skipping the outer Peek
                        ' test. The closing tag is not written again by the outer loop.
                        GoTo Label10
                    Else
                        If str <> "" Then
                            ' The line is buffered before the Section80C and total rewrites below,
                            ' so the copy keeps the source values while the Usr block gets the new
                            ' ones.
                            ComboBox1.Items.Add(str)
                            If InStr(1, str, "Section80C>", CompareMethod.Binary) <> 0 Then
                                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T80C'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                                If rs.RecordCount > 0 Then
                                    str = "        <ZALVERIXForm:Section80C>" & rs!txt1.Value & "" & "<ZALVERIXForm:/Section80C>"
                                    ' GLTOT6A swaps the old 80C amount for the stored one; for
                                    ' example, 180000 - 150000 + 120000 gives 150000. The total
                                    ' line must come after Section80C for this to be reflected.
                                    GLTOT6A = GLTOT6A - GL80COld + Val(rs!txt1.Value & "")
                                End If
                                rs.Close()
                            End If
                            If InStr(1, str, "TotalChapVIADeductions", CompareMethod.Binary) <> 0 Then
                                ' "###0" gives a whole number with no separators, so 150000 is
                                ' written as "150000". The closing tag is left in the
                                ' "<ZALVERIXForm:/" form for edfunGeneral_ZALVERIX1.
                                str = "        <ZALVERIXForm:TotalChapVIADeductions>" & Format(GLTOT6A, "###0") & "<ZALVERIXForm:/TotalChapVIADeductions>"
                            End If

                            fwriter.WriteLine(str)
                        End If
                    End If
Label11:
                    ' Reads the next raw line; the checks below run before and after it is
                    ' prefixed.
                    str = Freader.ReadLine()

                    ' Before 2018 the category line is written ahead of the Section80D line and is
                    ' not buffered, so only the Usr block has it. "Section80D>" does not match
                    ' "Section80DD>" or "Section80DDB>".
                    If GL80D_CAT <> "" And InStr(1, str, "Section80D>") <> 0 And Val(Mid(Glyear, 1, 4)) < 2018 Then
                        fwriter.WriteLine("<ZALVERIXForm:Section80DUsrType>" & GL80D_CAT & "</ZALVERIXForm:Section80DUsrType>")
                    End If


                    str = Replace(str, "<", "<ZALVERIXForm:")

                    ' For 2018 the Section80D line is replaced by a Section80DHealthInsPremium
                    ' group carrying its amount under the Usr name, with zero medical and
                    ' preventive amounts.
                    If Val(Mid(Glyear, 1, 4)) = 2018 And InStr(1, str, "Section80D>") <> 0 Then

                        fwriter.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>")
                        If GL80D_CAT <> "" Then fwriter.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                        fwriter.WriteLine(Replace(str, "Section80D", "Sec80DHealthInsurancePremiumUsr"))
                        fwriter.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                        fwriter.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")

                        fwriter.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                        ComboBox1.Items.Add(str)
                        ' Clearing str stops the loop top from writing or buffering the line
                        ' again. The plain Section80D line reaches only the copy.
                        str = ""

                    End If
                    ' For 2019 the premium is GL80D less any preventive check-up amount stored in
                    ' an 80D_PRE row.
                    If Val(Mid(Glyear, 1, 4)) = 2019 And InStr(1, str, "Section80D>") <> 0 Then

                        ComboBox1.Items.Add(str)
                        fwriter.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>")

                        Dim rso As New ADODB.Recordset
                        rso.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        rso.Open("select * from efile  where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type =  '80D_PRE'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rso.RecordCount > 0 Then
                            ' With GL80D 25000 and txt2 5000, the premium written is 20000. The
                            ' category is written only when that difference is positive.
                            If GL80D_CAT <> "" And (GL80D - Val(rso!txt2.Value.ToString & "")) > 0 Then fwriter.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                            str = "<ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>" & (GL80D - Val(rso!txt2.Value.ToString & "")) & "</ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>"
                            fwriter.WriteLine(str)
                            fwriter.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                            ' The check-up flag is written as 1 only when a non-zero preventive
                            ' amount is stored; the amount itself is always written, even when
                            ' zero.
                            If Val(rso!txt2.Value.ToString & "") <> 0 Then fwriter.WriteLine("<ZALVERIXForm:PreventiveHealthCheckUp>" & 1 & "</ZALVERIXForm:PreventiveHealthCheckUp>")

                            fwriter.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>" & Val(rso!txt2.Value.ToString & "") & "</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")
                            fwriter.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                            str = ""
                        Else
                            ' With no 80D_PRE row, the whole GL80D counts as premium, so the
                            ' category needs GL80D above zero. The source Section80D value is kept
                            ' under the Usr name.
                            If GL80D_CAT <> "" And GL80D > 0 Then fwriter.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                            fwriter.WriteLine(Replace(str, "Section80D", "Sec80DHealthInsurancePremiumUsr"))
                            fwriter.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                            fwriter.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>" & 0 & "</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")
                            fwriter.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                            str = ""
                        End If
                        rso.Close()
                    End If

                    ' From 2018, the 80U, 80DD and 80DDB user-type lines are written just ahead of
                    ' the matching deduction line, in the Usr block only.
                    If GL80U <> "" And Val(Mid(Glyear, 1, 4)) >= 2018 And InStr(1, str, "Section80U>") <> 0 Then
                        fwriter.WriteLine("<ZALVERIXForm:Section80UUsrType>" & GL80U & "</ZALVERIXForm:Section80UUsrType>")
                    End If


                    If GL80DD <> "" And Val(Mid(Glyear, 1, 4)) >= 2018 And InStr(1, str, "Section80DD>") <> 0 Then
                        fwriter.WriteLine("<ZALVERIXForm:Section80DDUsrType>" & GL80DD & "</ZALVERIXForm:Section80DDUsrType>")
                    End If

                    If GL80DDB <> "" And Val(Mid(Glyear, 1, 4)) >= 2018 And InStr(1, str, "Section80DDB>") <> 0 Then
                        fwriter.WriteLine("<ZALVERIXForm:Section80DDBUsrType>" & GL80DDB & "</ZALVERIXForm:Section80DDBUsrType>")
                    End If


                    ' Inner lines do not pass through the rename at the top of the outer loop, so
                    ' it is repeated here.
                    str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    ' A Section80ID line is skipped by reading the next one at once, so it is
                    ' neither written nor buffered.
                    If InStr(1, str, "Section80ID") <> 0 Then
                        GoTo Label11
                    End If


                End While
            End If
            ' Writes ordinary lines outside the block, and the last line read when the inner loop
            ' reaches end of file.
            fwriter.WriteLine(str)
        End While

        Freader.Close()
        fwriter.Close()
        ' The rewritten file overwrites the
        ' original and the temporary file is then removed.
        Dim f1 As New System.IO.FileInfo(Me.ClientPath & "_Dup")
        Dim f2 As System.IO.FileInfo
        f2 = f1.CopyTo(Me.ClientPath, True)
        f1.Delete()
    End Sub


End Class
