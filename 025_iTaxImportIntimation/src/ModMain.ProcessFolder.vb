' Moves files from the Intimations\Raw folder into Intimations\Final, then sorts the Final PDFs
' into subfolders and records each one in the database. The first pass matches each raw file name
' to assessee rows by the first three and last two characters of PAN, unzips archives, and calls
' RemoveRestrictions with a password built from a matching row's PAN and date of birth, retrying
' once with a second row. The second pass reads each Final PDF's title and type text, moves the
' file to a subfolder chosen by that text, finds the assessee1 code for the extracted PAN and
' year, and rewrites its Misc_Items rows. Both passes share one DataSet whose table "b" is added
' before each query and removed after it. After both passes the three FillPDFDetails routines run
' and the End statement stops the application.
Imports System.Data.Odbc

Partial Module ModMain
    ''' <summary>
    ''' Takes no arguments. Reads Glserver for the folder root and dCompany for the ODBC connection,
    ''' neither of which is declared here, and never returns to its caller because it finishes with
    ''' End.
    ''' </summary>
    Sub ProcessFolder()
        Dim Lstrpdf As String
        Dim libMda As New PelsaVel.PelsaVel
        ' One command object is shared by every delete and insert in the second pass, and its
        ' Connection is set again before each use.
        Dim Cmd As New OdbcCommand
        ' Reused for every database read in both passes. A table named "b" is added before each
        ' Fill and removed right after, because DataSet.Tables.Add throws when a table of that
        ' name is already present.
        Dim LRsAssessee As New DataSet
        Dim LDtblASST As New DataTable
        Dim OdbcAssessee As OdbcDataAdapter
        Dim LstrSQL As String
        Dim LstrFile As String
        Dim LstrAuthor As String, LARR() As String
        Dim LstrTitle As String, LstrFindpass As String
        Dim LintIndexPos As Integer
        Dim LintCounter As Integer
        Dim LstrFind As String, LstrChkPassword As String
        ' Set once the second assessee row has been tried, so the password retry runs at most once
        ' per file. It is cleared again before each new file is handled.
        Dim Lintcompanyno As Double, LblnChk143 As Boolean = False
        Dim LstrRtrn As String
        Dim LstrPenFile As String, LstrTemp As String
        Dim LstrFailPDF As String
        Dim PDFreader As iTextSharp.text.pdf.PdfReader
        Dim LstrPNO As String
        Dim PDFRead As MDAPDFRead.MDAPDF
        Dim LstrAssessmentyear As String
        Dim LstrSecurityan As String
        Dim LintStartPos As Integer
        Dim Fdir As String
        Dim LstrExtractedname As String
        '*************
        Dim LstrPAN As String, LstrYear As String
        Dim LstrCode As String, LstrCode2 As String, LstrCode3 As String
        Dim LstrDeductor As String, LstrSerial As String
        Dim LstrDeductee As String
        '*************
        Dim PDFRead2 As MDAPDFRead.MDAPDF
        Dim LstrPdfTitle As String, LstrFType As String
        '*************
        Dim LintStartPos16 As Integer
        Dim LstrExtractedname16 As String
        '*************
        Dim LstrExtractedname2 As String
        Dim LMdaTable As JALRIVIATable, LstrQry As String
        '*************
        Dim LMdaTable1 As JALRIVIATable, LstrQry1 As String
        Dim LintItem As Integer

        ' GetFiles returns only the files directly in Raw, not in its subfolders, and each one is
        ' handled on its own.
        Dim Dirs() As String = System.IO.Directory.GetFiles(Glserver & "\Intimations\Raw\")
        For i As Integer = 0 To Dirs.Length - 1
            ' Turns any "\/" sequence into a single backslash, so that splitting on "\" leaves the
            ' bare file name in the last element of LARR.
            LstrFile = Dirs(i).Replace("\/", "\")
            LARR = Split(LstrFile, "\")

            ' InStr is 1-based and returns 0 when the text is absent. The first "_" is used, and
            ' the first "-" is used only when the name has no underscore; with neither, the
            ' position stays 0 and the reads below start at character 1.
            LintIndexPos = InStr(LARR(UBound(LARR)), "_")
            If LintIndexPos = 0 Then
                LintIndexPos = InStr(LARR(UBound(LARR)), "-")
            End If
            Lstrpdf = LARR(UBound(LARR))

            ' Three characters after the separator. For "x_ABCDE1234F.pdf" the separator is at 2,
            ' so this gives "ABC", and Mid at 2+9=11 for two characters below gives "4F".
            LstrPenFile = Mid(Lstrpdf, LintIndexPos + 1, 3)


            LstrSecurityan = Mid(Lstrpdf, LintIndexPos + 9, 2)

            ' Finds assessee rows whose PAN starts with those three characters and ends with those
            ' two. More than one row can match, and the retry further down depends on that.
            LstrSQL = "Select *  from assessee " & _
                "Where left(PAN,3)='" & EscapeSqlText(LstrPenFile) & "' and Right(PAN,2)='" & EscapeSqlText(LstrSecurityan) & "'"

            OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
            ' Clear empties the rows but keeps the tables. Table "b" was removed at the end of the
            ' previous file, so the Add that follows does not collide.
            LRsAssessee.Clear()
            LRsAssessee.Tables.Add("b")
            LRsAssessee.Tables("b").Rows.Clear()
            OdbcAssessee.Fill(LRsAssessee.Tables("b"))

            LstrExtractedname = ""
            Lintcompanyno = 0
            ' With no matching assessee, the file is left in Raw unchanged and control falls
            ' through to the cleanup at label 100.
            If LRsAssessee.Tables("b").Rows.Count = 0 Then
            Else
                Lstrpdf = LstrFile
                LblnChk143 = False
                ' A path without ".ZIP" in any letter case is treated as a PDF already and goes
                ' straight to RemoveRestrictions.
                If InStr(UCase(LstrFile), ".ZIP", CompareMethod.Text) = 0 Then
                Else
                    Dim CUnzip As New PelsaVel.PelsaVel
                    ' The archive is extracted into Raw. Any return value other than "OK" skips
                    ' the file, so it stays in Raw and is picked up again on a later run.
                    LstrRtrn = CUnzip.UnZipFiles(Lstrpdf, Glserver & "\Intimations\Raw", "", True)
                    If LstrRtrn <> "OK" Then
                        GoTo 100
                    End If
                    LblnChk143 = False
                    ' The extracted PDF is looked for under the archive's path with .zip
                    ' (any letter case) replaced by .pdf.
                    Lstrpdf = Replace(Lstrpdf, ".zip", ".pdf", Compare:=CompareMethod.Text)
                End If
                ' The first matching row supplies the PAN and company number recorded for the
                ' file. Both are replaced if the second row has to be tried.
                LstrExtractedname = LRsAssessee.Tables("b").Rows(0)("PAN")
                Lintcompanyno = LRsAssessee.Tables("b").Rows(0)("company")
                ' The password is PAN followed by the birth date with its slashes removed.
                ' Escaping "/" in the format keeps a literal slash under any culture, so the
                ' Replace always finds it. A birth date of 5 March 1980 gives "05031980", and any
                ' "1800" in those digits becomes "0001", so 1 Jan 1800 gives "01010001".
                LstrFindpass = LRsAssessee.Tables("b").Rows(0)("PAN") & Replace(Replace(Format(LRsAssessee.Tables("b").Rows(0)("D_O_B"), "dd\/MM\/yyyy"), "/", ""), "1800", "0001")
1:
                ' The target in Final is the raw file name in upper case with ".ZIP" turned into
                ' ".pdf", so "a_x.pdf" becomes "A_X.PDF". The password is passed in lower case,
                ' and any result other than "NOT" counts as success. Label 1 lets the retry run
                ' this call again without extracting the archive a second time.
                LstrChkPassword = RemoveRestrictions(Lstrpdf, Glserver & "\Intimations\Final\" & Replace(UCase(LARR(UBound(LARR))), ".ZIP", ".pdf"), LstrFindpass.ToLower)
                If LstrChkPassword <> "NOT" Then
                    ' On success the source PDF in Raw is deleted. FillMailDet then receives the
                    ' original and target names along with the PAN and company number of the row
                    ' that worked.
                    Kill(Lstrpdf)
                    FillMailDet(LARR(UBound(LARR)), Replace(UCase(LARR(UBound(LARR))), ".ZIP", ".pdf"), LstrExtractedname, Lintcompanyno)
                    GoTo 100
                End If
                ' A failed attempt is retried once with the second matching row. Rows(1) is read
                ' only when Count is above 1, and if the retry also fails the file stays in Raw.
                If (LRsAssessee.Tables("b").Rows.Count > 1 And LblnChk143 = False) Then
                    LstrFindpass = LRsAssessee.Tables("b").Rows(1)("PAN") & Replace(Replace(Format(LRsAssessee.Tables("b").Rows(1)("D_O_B"), "dd\/MM\/yyyy"), "/", ""), "1800", "0001")
                    LstrExtractedname = LRsAssessee.Tables("b").Rows(1)("PAN")
                    Lintcompanyno = LRsAssessee.Tables("b").Rows(1)("company")
                    LblnChk143 = True
                    GoTo 1
                End If
            End If
100:
            ' Every path through the loop body without an error reaches this label, so table "b"
            ' is removed before the next file adds it again.
            Lstrpdf = LstrFile
            LRsAssessee.Tables.Remove("b")
        Next
        LstrFailPDF = ""
        ' Lists only files directly in Final, so PDFs already moved into its subfolders are not
        ' scanned again. A file that matches none of the tests below stays in Final and is
        ' examined again on the next run.
        Dim fn1() As String = System.IO.Directory.GetFiles(Glserver & "\Intimations\Final\")

        For Each s As String In fn1.Select(Function(f) f.Replace("\/", "\"))
            LstrFailPDF = s

            ' The reader is opened only to read the document information entries, and it is closed
            ' before the file is moved further down.
            PDFreader = New iTextSharp.text.pdf.PdfReader(LstrFailPDF)

            LstrAuthor = PDFreader.Info("Author").ToString
            LstrTitle = PDFreader.Info("Title").ToString
            PDFreader.Close()



            ' A title containing "143(1)" takes this branch without calling GetPDFTitle. Every
            ' other file is classified by the title and type text that GetPDFTitle returns.
            If InStr(LstrTitle, "143(1)") > 0 Then
                PDFRead = New MDAPDFRead.MDAPDF
                ' The output variables are cleared so that values from the previous file cannot
                ' carry over into this one.
                LstrPAN = ""
                LstrAssessmentyear = ""
                LstrSecurityan = ""
                LstrYear = ""
                LstrCode = ""
                LstrDeductee = ""
                LstrDeductor = ""
                LstrSerial = ""
                LstrCode3 = ""
                ' GetPDFInfo fills these variables in place. LstrSecurityan and LstrYear are the
                ' keys for the assessee1 lookup, while LstrPAN, LstrAssessmentyear and LstrYear
                ' are written to the Misc_Items row.
                PDFRead.GetPDFInfo(s, LstrPAN, LstrAssessmentyear, LstrSecurityan, LstrYear, LstrCode, LstrDeductee, LstrDeductor, LstrSerial, LstrCode3)

                LstrFile = s.ToString

                ' The subfolder is created the first time it is needed.
                Fdir = Glserver & "\Intimations\Final\F143_1"

                If Not System.IO.Directory.Exists(Fdir) Then
                    System.IO.Directory.CreateDirectory(Fdir)
                End If

                ' Scans for backslashes until none are left, which leaves LintStartPos one past
                ' the last one. For "\\srv\Intimations\Final\A.PDF", the Mid call that follows
                ' returns "A.PDF".
                LintStartPos = 1
                Do While InStr(LintStartPos, s, "\", CompareMethod.Text) <> 0
                    LintStartPos = InStr(LintStartPos, s, "\", CompareMethod.Text) + 1
                Loop

                LstrExtractedname2 = Mid(s, LintStartPos)
                ' Any file of the same name already in the subfolder is deleted first, because
                ' File.Move throws when the destination exists. The newer PDF replaces the older
                ' one.
                If System.IO.File.Exists(Fdir & "\" & LstrExtractedname2) = True Then
                    System.IO.File.Delete(Fdir & "\" & LstrExtractedname2)
                End If
                PDFRead = Nothing
                System.IO.File.Move(s, Fdir & "\" & LstrExtractedname2)

                ' FillMailDet1 receives the moved file's name, this branch's tag and the year read
                ' from the PDF. Its fourth argument differs from branch to branch.
                FillMailDet1(LstrExtractedname2, "143(1)", LstrYear, "")

                ' The code read by GetPDFInfo is thrown away here. The assessee1 Code for this PAN
                ' and year is used instead, and it stays empty when no row matches.
                LstrCode = ""

                LstrSQL = "Select *  from assessee1 " & _
  "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                ' Uses the same add, fill and remove pattern as the first pass, so table "b" is
                ' free again for the next lookup.
                OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                LRsAssessee.Clear()
                LRsAssessee.Tables.Add("b")
                LRsAssessee.Tables("b").Rows.Clear()
                OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                If LRsAssessee.Tables("b").Rows.Count > 0 Then
                    LstrCode = LRsAssessee.Tables("b").Rows(0)("Code")
                End If
                LRsAssessee.Tables.Remove("b")
                ' GlPackage chooses the SQL dialect. When it is true the statement is "Delete
                ' from" and the insert takes its date from SQLDate; otherwise it is "Delete *
                ' from" and the date is a #...# literal. Deleting before inserting means
                ' reprocessing the same notice replaces its MDA_STAT2 row rather than adding a
                ' second one.
                LstrSQL = "Delete " & IIf(GlPackage = True, "", "*") & " from Misc_Items " & _
                   "Where Code='" & EscapeSqlText(LstrCode) & "' and Type='MDA_STAT2' and name4 = '143(1)'"
                ' Connection is set here because Cmd is shared by every branch and every file.
                Cmd.Connection = dCompany
                Cmd.CommandText = LstrSQL
                Cmd.ExecuteNonQuery()


                If GlPackage = True Then
                    ' Linking stores the path relative to the Intimations folder, and Name4 holds
                    ' the same tag the delete above searches for.
                    LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                      " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F143_1\" & EscapeSqlText(LstrExtractedname2) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                      "','" & EscapeSqlText(LstrYear) & "','143(1)','" & SQLDate(Format(Now(), "dd-MM-yyyy")) & "')"

                Else
                    ' The date is built from today in dd-MM-yyyy form, passed through MDADate1,
                    ' and written with the invariant culture so that the month-first #MM/dd/yyyy#
                    ' literal always uses "/" as its separator.
                    LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                        " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F143_1\" & EscapeSqlText(LstrExtractedname2) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                        "','" & EscapeSqlText(LstrYear) & _
                          "','143(1)',#" & MDADate1(Format(Now(), "dd-MM-yyyy")).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#)"
                End If

                Cmd.CommandText = LstrSQL
                Cmd.ExecuteNonQuery()

                ' FillACK runs only when GetPDFInfo produced a non-empty deductor value.
                If LstrDeductor <> "" Then
                    FillACK(LstrCode, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                End If
            Else


                PDFRead2 = New MDAPDFRead.MDAPDF
                LstrPAN = ""
                LstrAssessmentyear = ""
                LstrSecurityan = ""
                LstrYear = ""
                LstrCode = ""
                LstrFType = ""
                LstrPdfTitle = ""
                LstrDeductee = ""
                LstrDeductor = ""
                LstrSerial = ""
                LstrCode3 = ""
                PDFRead2.GetPDFInfo(s, LstrPAN, LstrAssessmentyear, LstrSecurityan, LstrYear, LstrCode, LstrDeductee, LstrDeductor, LstrSerial, LstrCode3)
                ' GetPDFTitle returns the title and also fills LstrFType. The "154" and rejection
                ' tests check the title, while the later tests check LstrFType.
                LstrPdfTitle = PDFRead2.GetPDFTitle(s, LstrFType)

                ' Any title containing "154" anywhere matches here, before all of the type-text
                ' tests below.
                If InStr(LstrPdfTitle, "154") > 0 Then
                    LstrFile = s.ToString

                    Fdir = Glserver & "\Intimations\Final\F154"

                    If Not System.IO.Directory.Exists(Fdir) Then
                        System.IO.Directory.CreateDirectory(Fdir)
                    End If

                    LintStartPos16 = 1
                    Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                        LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                    Loop

                    LstrExtractedname16 = Mid(s, LintStartPos16)
                    If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                        System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                    End If
                    PDFRead2 = Nothing
                    System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                    ' This branch passes "Rectification Accepted" as the mail text. The steps
                    ' after it follow the 143(1) branch with the tag "154" and the F154 folder.
                    FillMailDet1(LstrExtractedname16, "154", LstrYear, "Rectification Accepted")

                    LstrCode = ""

                    LstrSQL = "Select *  from assessee1 " & _
      "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                    OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                    LRsAssessee.Clear()
                    LRsAssessee.Tables.Add("b")
                    LRsAssessee.Tables("b").Rows.Clear()
                    OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                    If LRsAssessee.Tables("b").Rows.Count > 0 Then
                        LstrCode = LRsAssessee.Tables("b").Rows(0)("Code")
                    End If
                    LRsAssessee.Tables.Remove("b")
                    ' The delete and the insert both use the tag "154", so the two stay paired.
                    LstrSQL = "Delete " & IIf(GlPackage = True, "", "*") & " from Misc_Items " & _
                       "Where Code='" & EscapeSqlText(LstrCode) & "' and Type='MDA_STAT2' and name4 = '154'"
                    Cmd.Connection = dCompany
                    Cmd.CommandText = LstrSQL
                    Cmd.ExecuteNonQuery()


                    If GlPackage = True Then
                        LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                          " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F154\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                          "','" & EscapeSqlText(LstrYear) & "','154','" & SQLDate(Format(Now(), "dd-MM-yyyy")) & "')"

                    Else
                        LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                            " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F154\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                            "','" & EscapeSqlText(LstrYear) & _
                              "','154',#" & MDADate1(Format(Now(), "dd-MM-yyyy")).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#)"
                    End If

                    Cmd.CommandText = LstrSQL
                    Cmd.ExecuteNonQuery()

                    If LstrDeductor <> "" Then
                        FillACK(LstrCode, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                    End If
                Else
                    ' Matches this exact title text. Misc_Items uses the tag "RectReje" in both
                    ' the delete and the insert, while FillMailDet1 gets "RECREJ".
                    If InStr(LstrPdfTitle, "CPC cannot process Rectification Application - Communication") > 0 Then
                        LstrFile = s.ToString

                        Fdir = Glserver & "\Intimations\Final\RectReje"

                        If Not System.IO.Directory.Exists(Fdir) Then
                            System.IO.Directory.CreateDirectory(Fdir)
                        End If

                        LintStartPos16 = 1
                        Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                            LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                        Loop

                        LstrExtractedname16 = Mid(s, LintStartPos16)
                        If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                            System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                        End If
                        PDFRead2 = Nothing
                        LstrFailPDF = Nothing
                        System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                        ' The mail tag differs from the database tag here, unlike the 154 and 245
                        ' branches, where the two are the same.
                        FillMailDet1(LstrExtractedname16, "RECREJ", LstrYear, "Rectification Rejected")

                        LstrCode = ""

                        LstrSQL = "Select *  from assessee1 " & _
                      "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                        OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                        LRsAssessee.Clear()
                        LRsAssessee.Tables.Add("b")
                        LRsAssessee.Tables("b").Rows.Clear()
                        OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                        If LRsAssessee.Tables("b").Rows.Count > 0 Then
                            LstrCode = LRsAssessee.Tables("b").Rows(0)("Code")
                        End If
                        LRsAssessee.Tables.Remove("b")
                        LstrSQL = "Delete " & IIf(GlPackage = True, "", "*") & " from Misc_Items " & _
                           "Where Code='" & EscapeSqlText(LstrCode) & "' and Type='MDA_STAT2' and Name4='RectReje'"
                        Cmd.Connection = dCompany
                        Cmd.CommandText = LstrSQL
                        Cmd.ExecuteNonQuery()


                        If GlPackage = True Then
                            LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                              " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\RectReje\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                              "','" & EscapeSqlText(LstrYear) & "','RectReje','" & SQLDate(Format(Now(), "dd-MM-yyyy")) & "')"

                        Else
                            LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                                " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\RectReje\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                                "','" & EscapeSqlText(LstrYear) & _
                                  "','RectReje',#" & MDADate1(Format(Now(), "dd-MM-yyyy")).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#)"
                        End If

                        Cmd.CommandText = LstrSQL
                        Cmd.ExecuteNonQuery()

                        If LstrDeductor <> "" Then
                            FillACK(LstrCode, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                        End If
                    Else
                        ' Reached only when the title matched neither of the earlier tests. A type
                        ' text containing "245" sends the file to the F245 folder.
                        If InStr(LstrFType, "245") > 0 Then
                            LstrFile = s.ToString

                            Fdir = Glserver & "\Intimations\Final\F245"

                            If Not System.IO.Directory.Exists(Fdir) Then
                                System.IO.Directory.CreateDirectory(Fdir)
                            End If

                            LintStartPos16 = 1
                            Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                                LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                            Loop

                            LstrExtractedname16 = Mid(s, LintStartPos16)
                            If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                                System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                            End If
                            PDFRead2 = Nothing
                            System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                            ' The steps after this call repeat the 143(1) pattern, with the tag
                            ' "245" in Name4 and "\Final\F245\" in Linking.
                            FillMailDet1(LstrExtractedname16, "245", LstrYear, "Refund Adjested against Demand")

                            LstrCode = ""

                            LstrSQL = "Select *  from assessee1 " & _
                          "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                            OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                            LRsAssessee.Clear()
                            LRsAssessee.Tables.Add("b")
                            LRsAssessee.Tables("b").Rows.Clear()
                            OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                            If LRsAssessee.Tables("b").Rows.Count > 0 Then
                                LstrCode = LRsAssessee.Tables("b").Rows(0)("Code")
                            End If
                            LRsAssessee.Tables.Remove("b")
                            LstrSQL = "Delete " & IIf(GlPackage = True, "", "*") & " from Misc_Items " & _
                               "Where Code='" & EscapeSqlText(LstrCode) & "' and Type='MDA_STAT2' and name4 = '245'"
                            Cmd.Connection = dCompany
                            Cmd.CommandText = LstrSQL
                            Cmd.ExecuteNonQuery()


                            If GlPackage = True Then
                                LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                                  " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F245\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                                  "','" & EscapeSqlText(LstrYear) & "','245','" & SQLDate(Format(Now(), "dd-MM-yyyy")) & "')"

                            Else
                                LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                                    " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F245\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                                    "','" & EscapeSqlText(LstrYear) & _
                                      "','245',#" & MDADate1(Format(Now(), "dd-MM-yyyy")).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#)"
                            End If

                            Cmd.CommandText = LstrSQL
                            Cmd.ExecuteNonQuery()

                            If LstrDeductor <> "" Then
                                FillACK(LstrCode, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                            End If

                        Else
                            ' Either of two type texts sends the file to ITRVRECD. This branch
                            ' writes a DIGIT row in Misc_Items instead of an MDA_STAT2 row, and it
                            ' keeps the assessee1 code in LstrCode2.
                            If InStr(LstrFType, "Receipt of ZALVERIX-V at Centralized Processing Center") > 0 Or _
                             InStr(LstrFType, "ZALVERIX V received at CPC – Bangalore") > 0 Then
                                LstrFile = s.ToString

                                Fdir = Glserver & "\Intimations\Final\ITRVRECD"

                                If Not System.IO.Directory.Exists(Fdir) Then
                                    System.IO.Directory.CreateDirectory(Fdir)
                                End If

                                LintStartPos16 = 1
                                Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                                    LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                                Loop

                                LstrExtractedname16 = Mid(s, LintStartPos16)
                                If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                                    System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                                End If
                                PDFRead2 = Nothing
                                System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                                FillMailDet1(LstrExtractedname16, "ITRVR", LstrYear, "ZALVERIX-V Recd. by CPC")

                                ' LstrCode2 is filled only from assessee1, so the code GetPDFInfo
                                ' put in LstrCode plays no part here.
                                LstrCode2 = ""

                                LstrSQL = "Select *  from assessee1 " & _
                              "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                                OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                                LRsAssessee.Clear()
                                LRsAssessee.Tables.Add("b")
                                LRsAssessee.Tables("b").Rows.Clear()
                                OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                                If LRsAssessee.Tables("b").Rows.Count > 0 Then
                                    LstrCode2 = LRsAssessee.Tables("b").Rows(0)("Code")
                                End If
                                LRsAssessee.Tables.Remove("b")
                                ' LstrItemID is the text after the last "/" in LstrPAN. For
                                ' "AB/12/345" the loop leaves LintItem at 7 and Mid returns "345";
                                ' with no "/" it is the whole value.
                                Dim LstrItemID As String = ""
                                LintItem = 1
                                Do While InStr(LintItem, LstrPAN, "/", CompareMethod.Text) <> 0
                                    LintItem = InStr(LintItem, LstrPAN, "/", CompareMethod.Text) + 1
                                Loop
                                If LintStartPos16 <> 0 Then
                                    LstrItemID = Mid(LstrPAN, LintItem) & ""
                                End If

                                LMdaTable = New JALRIVIATable
                                LstrQry = ""
                                ' Looks up the DIGIT row for this code. If none exists one is
                                ' inserted; otherwise the existing row is updated.
                                LMdaTable.OpenTable("select * from misc_items where code = '" & EscapeSqlText(LstrCode2) & "' and type = 'DIGIT'", dCompany)
                                If LMdaTable.Rows.Count = 0 Then

                                    If GlPackage = False Then
                                        ' date1 comes from LstrSerial when IsDate accepts it, and
                                        ' otherwise DateTextOrEmpty hands an empty string to
                                        ' MDADate1. Any "/" in LstrCode3 becomes "-" before it is
                                        ' stored in name3.
                                        LstrQry = "insert into misc_items (code,type,date1,name1,name2,name4,name3) values ('" & EscapeSqlText(LstrCode2) & "','DIGIT',#" & MDADate1(DateTextOrEmpty(LstrSerial)).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#,'" & EscapeSqlText(LstrDeductor) & "','" & EscapeSqlText(LstrSerial) & "','" & EscapeSqlText(LstrItemID) & "','" & EscapeSqlText(Replace(LstrCode3, "/", "-")) & "')"
                                    Else
                                        ' Same insert in the other dialect, with SQLDate producing
                                        ' the date value in place of the #...# literal.
                                        LstrQry = "insert into misc_items (code,type,date1,name1,name2,name4,name3) values ('" & EscapeSqlText(LstrCode2) & "','DIGIT'," & SQLDate(DateTextOrEmpty(LstrSerial)) & ",'" & EscapeSqlText(LstrDeductor) & "','" & EscapeSqlText(LstrSerial) & "','" & EscapeSqlText(LstrItemID) & "','" & EscapeSqlText(Replace(LstrCode3, "/", "-")) & "')"
                                    End If
                                    ExecuteSQL1(LstrQry, dCompany)
                                Else
                                    ' A non-empty name2 is kept, and only name4 and name3 change.
                                    ' name2 is filled from LstrSerial only when it is empty, and
                                    ' date1 and name1 are never changed by the update.
                                    If (LMdaTable.Rows(0)("name2").ToString & "") <> "" Then
                                        LstrQry = "update misc_items set name4='" & EscapeSqlText(LstrItemID) & "',name3 = '" & EscapeSqlText(Replace(LstrCode3, "/", "-")) & "' where code = '" & EscapeSqlText(LstrCode2) & "' and type = 'DIGIT'"
                                    Else
                                        LstrQry = "update misc_items set name4='" & EscapeSqlText(LstrItemID) & "',name2 = '" & EscapeSqlText(LstrSerial) & "',name3 = '" & EscapeSqlText(Replace(LstrCode3, "/", "-")) & "' where code = '" & EscapeSqlText(LstrCode2) & "' and type = 'DIGIT'"
                                    End If
                                    ExecuteSQL1(LstrQry, dCompany)
                                End If

                                If LstrDeductor <> "" Then
                                    ' Unlike the other branches, FillACK here also receives
                                    ' LstrItemID.
                                    FillACK(LstrCode2, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, LstrItemID)
                                End If
                            Else
                                ' For this type text, a DIGIT row with only date1 and name1 is
                                ' inserted when none exists for the code. An existing row is left
                                ' as it is.
                                If InStr(LstrFType, "Non-Receipt of ZALVERIX V for PAN") > 0 Then         'Non-Receipt of ZALVERIX V
                                    LstrFile = s.ToString

                                    Fdir = Glserver & "\Intimations\Final\ITRVNOT"

                                    If Not System.IO.Directory.Exists(Fdir) Then
                                        System.IO.Directory.CreateDirectory(Fdir)
                                    End If

                                    LintStartPos16 = 1
                                    Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                                        LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                                    Loop

                                    LstrExtractedname16 = Mid(s, LintStartPos16)
                                    If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                                        System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                                    End If
                                    PDFRead2 = Nothing
                                    System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                                    ' This call uses the tag "ITRVNR", and no MDA_STAT2 row is
                                    ' written in this branch.
                                    FillMailDet1(LstrExtractedname16, "ITRVNR", LstrYear, "ZALVERIX-V not Recd. by CPC")

                                    LstrCode2 = ""

                                    LstrSQL = "Select *  from assessee1 " & _
                                  "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                                    OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                                    LRsAssessee.Clear()
                                    LRsAssessee.Tables.Add("b")
                                    LRsAssessee.Tables("b").Rows.Clear()
                                    OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                                    If LRsAssessee.Tables("b").Rows.Count > 0 Then
                                        LstrCode2 = LRsAssessee.Tables("b").Rows(0)("Code")
                                    End If
                                    LRsAssessee.Tables.Remove("b")

                                    LstrQry1 = ""
                                    LMdaTable1 = New JALRIVIATable
                                    LMdaTable1.OpenTable("select * from misc_items where code = '" & EscapeSqlText(LstrCode2) & "' and type = 'DIGIT'", dCompany)
                                    If LMdaTable1.Rows.Count = 0 Then
                                        If GlPackage = False Then
                                            LstrQry1 = "insert into misc_items (code,type,date1,name1) values ('" & EscapeSqlText(LstrCode2) & "','DIGIT',#" & MDADate1(DateTextOrEmpty(LstrSerial)).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#,'" & EscapeSqlText(LstrDeductor) & "')"
                                        Else
                                            LstrQry1 = "insert into misc_items (code,type,date1,name1) values ('" & EscapeSqlText(LstrCode2) & "','DIGIT'," & SQLDate(DateTextOrEmpty(LstrSerial)) & ",'" & EscapeSqlText(LstrDeductor) & "')"
                                        End If
                                        ExecuteSQL1(LstrQry1, dCompany)
                                    End If


                                    If LstrDeductor <> "" Then
                                        FillACK(LstrCode2, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                                    End If
                                Else
                                    ' Last type test. A file that matches none of these tests is
                                    ' neither moved nor recorded, and it stays in Final.
                                    If InStr(LstrFType, "Notice under section 139(9)") > 0 Then
                                        LstrFile = s.ToString

                                        Fdir = Glserver & "\Intimations\Final\F139_9"

                                        If Not System.IO.Directory.Exists(Fdir) Then
                                            System.IO.Directory.CreateDirectory(Fdir)
                                        End If

                                        LintStartPos16 = 1
                                        Do While InStr(LintStartPos16, s, "\", CompareMethod.Text) <> 0
                                            LintStartPos16 = InStr(LintStartPos16, s, "\", CompareMethod.Text) + 1
                                        Loop

                                        LstrExtractedname16 = Mid(s, LintStartPos16)
                                        If System.IO.File.Exists(Fdir & "\" & LstrExtractedname16) = True Then
                                            System.IO.File.Delete(Fdir & "\" & LstrExtractedname16)
                                        End If
                                        PDFRead2 = Nothing
                                        System.IO.File.Move(s, Fdir & "\" & LstrExtractedname16)

                                        ' Rebuilds the year from characters 5 to 8 of LstrPAN,
                                        ' replacing the year from GetPDFInfo. For "ABCD2324X" it
                                        ' gives "20" & "23" & "-" & "24" = "2023-24", and that
                                        ' value is used for the mail details, the assessee1 lookup
                                        ' and Name3.
                                        LstrYear = "20" & Mid(LstrPAN, 5, 2) & "-" & Mid(LstrPAN, 7, 2)
                                        FillMailDet1(LstrExtractedname16, "139_9", LstrYear, "")

                                        LstrCode = ""

                                        LstrSQL = "Select *  from assessee1 " & _
          "Where PAN='" & EscapeSqlText(LstrSecurityan) & "' and Year='" & EscapeSqlText(LstrYear) & "'"

                                        OdbcAssessee = New OdbcDataAdapter(LstrSQL, dCompany)
                                        LRsAssessee.Clear()
                                        LRsAssessee.Tables.Add("b")
                                        LRsAssessee.Tables("b").Rows.Clear()
                                        OdbcAssessee.Fill(LRsAssessee.Tables("b"))
                                        If LRsAssessee.Tables("b").Rows.Count > 0 Then
                                            LstrCode = LRsAssessee.Tables("b").Rows(0)("Code")
                                        End If
                                        LRsAssessee.Tables.Remove("b")
                                        ' The delete and the insert both use the tag "139_9", with
                                        ' Linking under "\Final\F139_9\".
                                        LstrSQL = "Delete " & IIf(GlPackage = True, "", "*") & " from Misc_Items " & _
                                           "Where Code='" & EscapeSqlText(LstrCode) & "' and Type='MDA_STAT2' and name4 = '139_9'"
                                        Cmd.Connection = dCompany
                                        Cmd.CommandText = LstrSQL
                                        Cmd.ExecuteNonQuery()


                                        If GlPackage = True Then
                                            LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                                              " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F139_9\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                                              "','" & EscapeSqlText(LstrYear) & "','139_9','" & SQLDate(Format(Now(), "dd-MM-yyyy")) & "')"

                                        Else
                                            LstrSQL = "Insert Into Misc_Items (Code,Type,Linking,Name1,Name2,Name3,Name4,date1)" & _
                                                " Values ('" & EscapeSqlText(LstrCode) & "','MDA_STAT2','\Final\F139_9\" & EscapeSqlText(LstrExtractedname16) & "','" & EscapeSqlText(LstrPAN) & "','" & EscapeSqlText(LstrAssessmentyear) & _
                                                "','" & EscapeSqlText(LstrYear) & _
                                                  "','139_9',#" & MDADate1(Format(Now(), "dd-MM-yyyy")).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#)"
                                        End If

                                        Cmd.CommandText = LstrSQL
                                        Cmd.ExecuteNonQuery()

                                        If LstrDeductor <> "" Then
                                            FillACK(LstrCode, LstrYear, LstrDeductor, LstrSerial, LstrCode3, LstrAssessmentyear, "")
                                        End If
                                    Else
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        Next

        ' These run once after both passes, whatever happened to individual files. Each is given
        ' one of the tags written above, and the End statement that follows stops the whole
        ' application, not just this routine.
        FillPDFDetails("143(1)")
        FillPDFDetails1("245")
        FillPDFDetails2("139_9")
        End
    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and each single quote is doubled so it can
    ''' sit inside a quoted SQL literal: "O'Hara" becomes "O''Hara".
    ''' </summary>
    Private Function EscapeSqlText(ByVal LstrValue As String) As String
        Return (LstrValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the text unchanged when IsDate accepts it under the current culture, and ""
    ''' otherwise, so "abc" gives "".
    ''' </summary>
    Private Function DateTextOrEmpty(ByVal LstrValue As String) As String
        If IsDate(LstrValue) Then
            Return LstrValue
        End If
        Return ""
    End Function
End Module
