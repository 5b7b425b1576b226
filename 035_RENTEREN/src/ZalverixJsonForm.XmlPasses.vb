' Rewrites the XML return file at ClientPath line by line as plain text, without an XML parser.
' Each pass reads ClientPath through the shared _sourceStream field and writes to ClientPath &
' "_Dup". The year passes and RemoveRows_Xml then copy _Dup back over ClientPath and delete it.
' EditXmlFile starts a fresh _Dup, and edfunGeneral_UD and edfunGeneral_OTNew append sections to
' it, so _Dup builds up piece by piece until a call to edfunGeneral_UD with flg True copies it
' back. The year passes swap the declaration and root, put the ZALVERIXForm prefix on every tag
' and, for 2013 and 2014, write the deduction block twice.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' The ZALVERIX passes use this as a line buffer. It holds the deduction block so the block can
    ''' be written a second time under its plain name.
    ''' </summary>
    Friend WithEvents ComboBox1 As ComboBox

    ''' <summary>
    ''' Drops the source's first two lines and writes a new declaration and a root chosen by year.
    ''' Every later "&lt;" gets the ZALVERIXForm prefix. Inside the deduction block, Section80C and
    ''' the two totals are recomputed from the efile table and globals, and 80D, 80U, 80DD and 80DDB
    ''' lines get extra elements by year.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount a real count after Open. The same recordset is
        ' reopened and closed for each Section80C line.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim RowCnt As Integer
        ' Holds how far the database 80C amount exceeds GL80COld. It stays 0 unless a Section80C
        ' line comes before TotPartBchapterVIA in the block.
        Dim Dsec80C As Double = 0
        ' Cleared only once per call, so if the source had two such blocks, the second replay
        ' would also repeat the first block's lines.
        ComboBox1.Items.Clear()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        ' In Append mode, any _Dup left from an earlier pass keeps its content, and this output
        ' goes after it before everything is copied over ClientPath.
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)

        ' The source's first line is read only to skip it. Of the two declarations assigned next,
        ' only the UTF-8 one is written.
        Dim sData As String = ObjR.ReadLine
        sData = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
        sData = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        ObjW.WriteLine(sData)
        ' The year is the first four characters of GlYear, so a value starting "2017" gives
        ' 2017. A non-numeric start gives 0. From 2017 the root declares ZALVERIX3 instead of ZALVERIX4.
        If (Val(Mid(GlYear, 1, 4)) < 2017) Then
            sData = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        Else
            sData = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        End If
        ObjW.WriteLine(sData)
        ' Reads and drops the source's second line, because the root written above takes its
        ' place.
        sData = ObjR.ReadLine
        While ObjR.Peek > -1
            sData = ObjR.ReadLine
            sData = Replace(sData, "<", "<ZALVERIXForm:")
            sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")

            ' Only a line that is exactly the opening tag after trimming starts block handling.
            ' Other lines fall through to the write at the end of the loop.
            If Trim(sData) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While ObjR.Peek > -1
                    ' Every "<" was prefixed, so closing tags arrive as "<ZALVERIXForm:/Tag>" and
                    ' must be matched in that form. On the closing tag, the buffered block is
                    ' written again under its original name. This gives a UsrDeductUndChapVIA
                    ' copy followed by a plain copy. Continue While skips the write at the end
                    ' of the outer loop, so the closing tag is not emitted again.
                    If Trim(sData) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        ObjW.WriteLine(sData)
                        ComboBox1.Items.Add(sData)
                        For RowCnt = 0 To ComboBox1.Items.Count() - 1
                            ObjW.WriteLine(Replace(CType(ComboBox1.Items.Item(RowCnt), String), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next RowCnt
                        Continue While
                    End If
                    ' Empty strings are neither buffered nor written. The 80D branches below set
                    ' sData to "" to mark a line they have already written.
                    If sData <> "" Then
                        ' The line is buffered before the 80C and total edits below. The plain
                        ' copy therefore keeps the source values, while this Usr copy gets the
                        ' recomputed ones.
                        ComboBox1.Items.Add(sData)

                        If InStr(1, sData, "Section80C>") Then
                            ' The trailing ">" in the search keeps longer element names from
                            ' matching. If the T80C row exists, its txt1 overrides the amount.
                            ' Example: GL80COld 100000, txt1 150000 and GLTOT6A 180000 give
                            ' GLTOT6A 230000 and Dsec80C 50000.
                            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'T80C'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                            If rs.RecordCount > 0 Then
                                sData = "        <ZALVERIXForm:Section80C>" & rs.Fields("txt1").Value & "" & "<ZALVERIXForm:/Section80C>"
                                GLTOT6A = GLTOT6A - GL80COld + Val(rs.Fields("txt1").Value & "")
                                Dsec80C = Val(rs.Fields("txt1").Value & "") - GL80COld
                            End If
                            rs.Close()
                        End If

                        If InStr(1, sData, "TotalChapVIADeductions") Then
                            ' Uses GLTOT6A as adjusted by any earlier Section80C line. The "###0"
                            ' format gives a whole number with no group separators.
                            sData = "        <ZALVERIXForm:TotalChapVIADeductions>" & VB.Format(GLTOT6A, "###0") & "</ZALVERIXForm:TotalChapVIADeductions>"
                        End If

                        If InStr(1, sData, "TotPartBchapterVIA>") Then
                            ' GlDEDTot1 plus the 80C difference, so 200000 plus a Dsec80C of 50000
                            ' is written as 250000.
                            sData = "        <ZALVERIXForm:TotPartBchapterVIA>" & VB.Format(GlDEDTot1 + Dsec80C, "###0") & "</ZALVERIXForm:TotPartBchapterVIA>"
                        End If
                        ObjW.WriteLine(sData)
                    End If

                    ' The next line is read before prefixing, so the pre-2018 check below looks at
                    ' the raw text. "Section80D>" does not match Section80DD or Section80DDB
                    ' lines.
                    sData = ObjR.ReadLine
                    ' Before 2018, a Section80DUsrType line carrying GL80D_CAT goes just ahead of
                    ' the Section80D line.
                    If GL80D_CAT <> "" And InStr(1, sData, "Section80D>") <> 0 And Val(Mid(GlYear, 1, 4)) < 2018 Then
                        ObjW.WriteLine("<ZALVERIXForm:Section80DUsrType>" & GL80D_CAT & "</ZALVERIXForm:Section80DUsrType>")
                    End If
                    sData = Replace(sData, "<", "<ZALVERIXForm:")
                    ' For 2018 the Section80D line becomes a Section80DHealthInsPremium group. The
                    ' group holds the category, the amount under a renamed element, and zero
                    ' medical and check-up amounts. The original line is still buffered for the
                    ' plain copy.
                    If Val(Mid(GlYear, 1, 4)) = 2018 And InStr(1, sData, "Section80D>") <> 0 Then
                        ObjW.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>")
                        If GL80D_CAT <> "" Then
                            ObjW.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                        End If
                        ObjW.WriteLine(Replace(sData, "Section80D", "Sec80DHealthInsurancePremiumUsr"))
                        ObjW.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                        ObjW.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")
                        ObjW.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                        ComboBox1.Items.Add(sData)
                        ' An empty sData stops the checks below and the write at the top of the
                        ' loop from emitting the line again.
                        sData = ""

                    End If
                    ' For 2019, an 80D_PRE row splits GL80D: txt2 is the check-up amount and the
                    ' rest is the premium. Example: GL80D 25000 and txt2 5000 write premium 20000,
                    ' check-up 5000 and the PreventiveHealthCheckUp flag 1.
                    If Val(Mid(GlYear, 1, 4)) = 2019 And InStr(1, sData, "Section80D>") <> 0 Then
                        ComboBox1.Items.Add(sData)
                        ObjW.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>")
                        Dim rs1 As New ADODB.Recordset
                        rs1.CursorLocation = CursorLocationEnum.adUseClient
                        rs1.Open("select * from efile  where code =  '" & Replace(Trim(Glcode), "'", "''") & "' and type =  '80D_PRE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                        If rs1.RecordCount > 0 Then
                            ' The category is written only when the premium left after the
                            ' check-up amount is positive.
                            If GL80D_CAT <> "" And GL80D - Val(rs1.Fields("txt2").Value.ToString & "") > 0 Then
                                ObjW.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                            End If
                            sData = "<ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>" & (GL80D - Val(rs1.Fields("txt2").Value.ToString & "")) & "</ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>"
                            ObjW.WriteLine(sData)
                            ObjW.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                            If Val(rs1.Fields("txt2").Value.ToString & "") <> 0 Then
                                ObjW.WriteLine("<ZALVERIXForm:PreventiveHealthCheckUp>1</ZALVERIXForm:PreventiveHealthCheckUp>")
                            End If
                            ObjW.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>" & Val(rs1.Fields("txt2").Value.ToString & "") & "</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")
                            ObjW.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                            sData = ""
                        Else
                            ' Without an 80D_PRE row, the group is the same as the 2018 one, but
                            ' the category also needs GL80D above zero.
                            If GL80D_CAT <> "" And GL80D > 0 Then
                                ObjW.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" & GL80D_CAT & "</ZALVERIXForm:HealthInsurancePremium>")
                            End If
                            ObjW.WriteLine(Replace(sData, "Section80D", "Sec80DHealthInsurancePremiumUsr"))
                            ObjW.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>")
                            ObjW.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>")
                            ObjW.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>")
                            sData = ""
                        End If
                        rs1.Close()
                    End If
                    ' From 2018, each UsrType line is written just ahead of its matching section
                    ' line when its global is set. Lines already blanked by the 80D branches no
                    ' longer match.
                    If GL80U <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, sData, "Section80U>") <> 0 Then
                        ObjW.WriteLine("<ZALVERIXForm:Section80UUsrType>" & GL80U & "</ZALVERIXForm:Section80UUsrType>")
                    End If
                    If GL80DD <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, sData, "Section80DD>") <> 0 Then
                        ObjW.WriteLine("<ZALVERIXForm:Section80DDUsrType>" & GL80DD & "</ZALVERIXForm:Section80DDUsrType>")
                    End If
                    If GL80DDB <> "" And Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(1, sData, "Section80DDB>") <> 0 Then
                        ObjW.WriteLine("<ZALVERIXForm:Section80DDBUsrType>" & GL80DDB & "</ZALVERIXForm:Section80DDBUsrType>")
                    End If
                    ' The renamed line is handled on the next round of this inner loop, where
                    ' either the closing-tag check or the buffered write picks it up.
                    sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            ' Writes lines outside the block here. If the file ends inside the block, the last
            ' line read is written here too.
            ObjW.WriteLine(sData)
        End While

        ObjR.Close()
        ObjW.Close()
        ' The rewritten copy overwrites ClientPath and the temporary file is deleted, so the next
        ' pass starts with no _Dup.
        Dim ObjNewFile As New FileInfo(ClientPath & "_Dup")
        Dim flg1 As FileInfo = ObjNewFile.CopyTo(ClientPath, True)
        ObjNewFile.Delete()
    End Sub

    ''' <summary>
    ''' Same block rewrite as the 2014 pass, with a fixed ISO-8859-1 declaration and a root listing
    ''' all four form namespaces. There are no database or 80D edits: block lines are written once
    ''' with the Usr name, then replayed with the plain name.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()
        ComboBox1.Items.Clear()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)

        Dim sData As String = ObjR.ReadLine
        sData = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
        ObjW.WriteLine(sData)
        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        ObjW.WriteLine(sData)
        sData = ObjR.ReadLine
        While ObjR.Peek > -1
            sData = ObjR.ReadLine
            sData = Replace(sData, "<", "<ZALVERIXForm:")
            sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")

            If Trim(sData) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While ObjR.Peek > -1
                    If Trim(sData) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        ObjW.WriteLine(sData)
                        ComboBox1.Items.Add(sData)
                        For RowCnt = 0 To ComboBox1.Items.Count() - 1
                            ObjW.WriteLine(Replace(CType(ComboBox1.Items.Item(RowCnt), String), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next RowCnt
                        Continue While
                    End If
                    ' Unlike the 2014 pass, empty lines inside the block are written and buffered
                    ' too.
                    ObjW.WriteLine(sData)
                    ComboBox1.Items.Add(sData)
                    sData = ObjR.ReadLine
                    sData = Replace(sData, "<", "<ZALVERIXForm:")
                    sData = Replace(sData, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            ObjW.WriteLine(sData)
        End While
        ObjR.Close()
        ObjW.Close()
        Dim ObjNewFile As New FileInfo(ClientPath + "_Dup")
        Dim flg1 As FileInfo = ObjNewFile.CopyTo(ClientPath, True)
        ObjNewFile.Delete()
    End Sub
    ''' <summary>
    ''' Replaces only the declaration and root, and prefixes every tag; there is no block handling.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)

        Dim sData As String = ObjR.ReadLine
        sData = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        ObjW.WriteLine(sData)
        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        ObjW.WriteLine(sData)
        sData = ObjR.ReadLine
        While ObjR.Peek > -1
            sData = ObjR.ReadLine
            sData = Replace(sData, "<", "<ZALVERIXForm:")
            ObjW.WriteLine(sData)
        End While
        ObjR.Close()
        ObjW.Close()
        Dim ObjNewFile As New FileInfo(ClientPath + "_Dup")
        Dim flg1 As FileInfo = ObjNewFile.CopyTo(ClientPath, True)
        ObjNewFile.Delete()
    End Sub
    ''' <summary>
    ''' Works like the 2010 pass, except the source's own first line is kept as the declaration.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)

        Dim sData As String = ObjR.ReadLine
        ObjW.WriteLine(sData)
        sData = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        ObjW.WriteLine(sData)
        sData = ObjR.ReadLine
        While ObjR.Peek > -1
            sData = ObjR.ReadLine
            sData = Replace(sData, "<", "<ZALVERIXForm:")
            ObjW.WriteLine(sData)
        End While
        ObjR.Close()
        ObjW.Close()
        Dim ObjNewFile As New FileInfo(ClientPath + "_Dup")
        Dim flg1 As FileInfo = ObjNewFile.CopyTo(ClientPath, True)
        ObjNewFile.Delete()
    End Sub

    ''' <summary>
    ''' Turns dataset-style output into return XML in place. Lines naming NewDataSet are renamed,
    ''' the default-namespace declarations are removed, and midnight time suffixes are cut from
    ''' dates.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        Dim fs As New FileStream(ClientPath, FileMode.Open)
        Dim objNewFileInfo As New FileInfo(ClientPath & "_Dup")
        ' CreateNew below fails if the file exists, so a leftover _Dup is deleted first.
        If objNewFileInfo.Exists Then
            objNewFileInfo.Delete()
        End If
        Dim objNewFS As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim objW As StreamWriter = New StreamWriter(objNewFS)
        Dim objR As StreamReader = New StreamReader(fs)
        Dim Dupstr As String
        Dim IntVal1 As Integer
        Dim IntVal2 As Integer
        Dim ITRFORM As String

        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            ITRFORM = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX4"""
        Else
            ITRFORM = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX3"""
        End If

        Dim ITRFORM_1 As String = "xmlns=""http://incometaxindiaefiling.gov.in/master"""

        While objR.Peek > -1

            Dupstr = objR.ReadLine
            ' InStr here ignores case, but Replace uses its default binary compare, so only the
            ' exact spelling NewDataSet is renamed.
            If InStr(Dupstr, "NewDataSet", CompareMethod.Text) <> 0 Then
                Dupstr = Replace(Dupstr, "NewDataSet", "ZALVERIX")
            End If

            If Not (Dupstr = "<NewDataSet>" Or Dupstr = "</NewDataSet>") Then
                ' The default-namespace declarations for the form (ZALVERIX4 before 2017, ZALVERIX3
                ' after) and for master are removed. The comparison ignores case.
                If InStr(Dupstr, ITRFORM, CompareMethod.Text) <> 0 Then Dupstr = Replace(Dupstr, ITRFORM, "")
                If InStr(Dupstr, ITRFORM_1, CompareMethod.Text) <> 0 Then Dupstr = Replace(Dupstr, ITRFORM_1, "")
                If InStr(Dupstr, "NewDataSet", CompareMethod.Text) <> 0 Then Dupstr = Replace(Dupstr, "NewDataSet ", "ITRETURN:ZALVERIX")
                ' Cuts everything from the first "T00:" up to the next "<". Example:
                ' "<DOB>1980-05-01T00:00:00+05:30</DOB>" becomes "<DOB>1980-05-01</DOB>". A "<"
                ' must follow, otherwise IntVal2 is 0 and Mid raises an error.
                If InStr(Dupstr, "T00:00:00", CompareMethod.Text) <> 0 Then
                    IntVal1 = InStr(Dupstr, "T00:", CompareMethod.Text)
                    IntVal2 = InStr(IntVal1, Dupstr, "<", CompareMethod.Text)
                    Dupstr = Mid(Dupstr, 1, IntVal1 - 1) + Mid(Dupstr, IntVal2)
                    objW.WriteLine(Dupstr)
                Else
                    objW.WriteLine(Dupstr)
                End If
            End If
        End While

        objR.Close()
        objW.Close()
        Dim flg As FileInfo = objNewFileInfo.CopyTo(ClientPath, True)
        objNewFileInfo.Delete()
    End Sub
    ''' <summary>
    ''' Starts a fresh _Dup holding the source lines up to and including the first one containing
    ''' "&lt;PersonalInfo&gt;" in any case. Nothing is copied back, so later passes that open _Dup
    ''' in Append mode add after this header.
    ''' </summary>
    Private Sub EditXmlFile()
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim grdobjNewFileInfo As New FileInfo(ClientPath & "_Dup")
        ' CreateNew needs the path to be free, so an old _Dup is removed first.
        If grdobjNewFileInfo.Exists Then
            grdobjNewFileInfo.Delete()
        End If

        Dim grdobjNewFS As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim grdobjW As StreamWriter = New StreamWriter(grdobjNewFS)
        Dim grdobjR As StreamReader = New StreamReader(_sourceStream)
        Dim Dupstr As String

        While grdobjR.Peek > -1
            Dupstr = grdobjR.ReadLine
            If InStr(Dupstr, "<PersonalInfo>", CompareMethod.Text) <> 0 Then
                grdobjW.WriteLine(Dupstr)
                Exit While
            End If
            grdobjW.WriteLine(Dupstr)
        End While
        grdobjR.Close()
        grdobjW.Close()

    End Sub

    ''' <summary>
    ''' Appends to _Dup the lines from the first one containing StartStr through the first one
    ''' containing EndStr, checked from the start line on and ignoring case. With flg True, the
    ''' accumulated _Dup then replaces ClientPath; otherwise it stays for more appends.
    ''' </summary>
    Private Sub edfunGeneral_UD(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)
        Dim strin As String
        ' Stays 0 until the start line has been written, then is 1 for the rest of the section.
        Dim trFlg As Integer
        Dim Str3 As String = ""
        While ObjR.Peek > -1
            strin = ObjR.ReadLine()


            ' Inside the section, a TotalBalCFNY line is held back and the next line is taken in
            ' its place. The held line is written just before the end line, so Start,
            ' TotalBalCFNY, B, End come out as Start, B, TotalBalCFNY, End. If there is no such
            ' line, an empty line precedes the end line.
            If trFlg = 1 And InStr(strin, "TotalBalCFNY>", CompareMethod.Text) Then
                Str3 = strin
                strin = ObjR.ReadLine()
            End If

            If trFlg = 1 Then
            ElseIf InStr(strin, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If

            If InStr(strin, EndStr, CompareMethod.Text) Then
                ObjW.WriteLine(Str3)
            End If

            ObjW.WriteLine(strin)

            ' The end line finishes the pass, so lines after it are never read.
            If InStr(strin, EndStr, CompareMethod.Text) Then Exit While
            trFlg = 1
        End While
        ObjR.Close()
        ObjW.Close()
        If flg Then
            Dim ObjNewFile As New FileInfo(ClientPath + "_Dup")
            Dim flg1 As FileInfo = ObjNewFile.CopyTo(ClientPath, True)
            ObjNewFile.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Appends to _Dup the lines from the first one containing StartStr, in any case. It stops
    ''' before a line that trims to "&lt;Deductions&gt;", or from 2014 one that trims to
    ''' "&lt;IncChargblSplRateOS&gt;". _Dup is not copied back here.
    ''' </summary>
    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)
        Dim objfile As New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim ObjW As New StreamWriter(objfile)
        Dim ObjR As New StreamReader(_sourceStream)
        Dim strin As String
        Dim trFlg As Boolean = False
        While ObjR.Peek > -1
            strin = ObjR.ReadLine()
            ' The stop lines are tested before the start check, so one met before StartStr ends
            ' the pass with nothing written.
            If Trim(strin) = "<Deductions>" Then
                Exit While
            End If
            If Trim(strin) = "<IncChargblSplRateOS>" And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Exit While
            End If

            If trFlg = True Then
            ElseIf InStr(strin, StartStr, CompareMethod.Text) = 0 Then
                Continue While
            End If

            ObjW.WriteLine(strin)
            trFlg = True
        End While
        ObjR.Close()
        ObjW.Close()
    End Sub
End Class
