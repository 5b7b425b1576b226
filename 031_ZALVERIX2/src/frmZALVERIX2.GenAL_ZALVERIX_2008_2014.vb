' Produces and rewrites an XML return file at ClientPath by way of a work file named ClientPath
' plus "_Dup". GenAL builds a ScheduleAL element from database figures, and edfunGeneral_BAL
' copies one line found after a TaxPaid tag; both only append to the work file.
' edfunGeneral_ZALVERIX and its year-suffixed variants each read ClientPath line by line. They
' write a declaration (the original one or a fixed one) and a namespace-declaring root in place of
' the first two lines, and prefix every tag with "ZALVERIXForm:". They then copy the work file
' over ClientPath and delete it. edfunGeneral_ZALVERIX1 is the pass that repairs the closing tags
' this prefixing produces. Every method opens the work file in append mode, so lines that GenAL or
' edfunGeneral_BAL leave there come ahead of the next pass's output when that file is copied over
' ClientPath.
Imports System.Data.OleDb
Imports ADODB
Imports SHDocVw
Imports System.IO

Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads the Sch_AL figures stored for the current Glcode, keyed by slno, and appends a
    ''' complete ScheduleAL element to the work file. Slno values the Select Case does not list are
    ''' ignored. When no rows match, the element is still written, with every amount 0.
    ''' </summary>
    Private Sub GenAL()

        ' Append mode places the schedule after whatever the work file already holds, and
        ' ClientPath itself is not touched here.
        Dim fs As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)
        Dim f1 As String
        Dim w_writer As New System.IO.StreamWriter(fs)
        f1 = ""
        Dim rsrch As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count instead of -1, which
        ' the check below relies on.
        rsrch.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' In VB.NET the As clause applies to every name in the list, so all twelve are Double, and
        ' each keeps 0 unless a row with its slno is read.
        Dim BankAdd, BankID, AcNo, yrdet, Rate, taxdate, Property1, Value1, Value2, Value3, Vehicle1, Valuation1 As Double

        BankAdd = 0
        BankID = 0
        AcNo = 0
        yrdet = 0
        Rate = 0
        taxdate = 0
        Property1 = 0
        Value1 = 0
        Value2 = 0
        Value3 = 0
        Vehicle1 = 0
        Valuation1 = 0

        Dim cmdSel As New ADODB.Command
        cmdSel.ActiveConnection = con
        ' Glcode is bound through the ? placeholder rather than concatenated into the SQL. Rows
        ' come in slno order, so when several rows share an slno, the last one read sets the
        ' value.
        cmdSel.CommandText = "select * from ret_taxauditnew where code = ? and d_type='Sch_AL' order by slno"
        cmdSel.Parameters.Append(cmdSel.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsrch.Open(cmdSel, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsrch.RecordCount > 0 Then
            rsrch.MoveFirst()
            Do While rsrch.EOF = False
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. Val
                ' also keeps only the leading number, so a figure of "1500.50" gives 1500.5.
                ' Example: a row with slno 12 and that figure sets Value1 to 1500.5.
                Select Case Val(rsrch.Fields("slno").Value & "")
                    Case 3
                        BankAdd = Val(rsrch.Fields("figure").Value & "")
                    Case 4
                        BankID = Val(rsrch.Fields("figure").Value & "")
                    Case 7
                        AcNo = Val(rsrch.Fields("figure").Value & "")
                    Case 8
                        yrdet = Val(rsrch.Fields("figure").Value & "")
                    Case 9
                        Rate = Val(rsrch.Fields("figure").Value & "")
                    Case 10
                        taxdate = Val(rsrch.Fields("figure").Value & "")
                    Case 11
                        Property1 = Val(rsrch.Fields("figure").Value & "")
                    Case 12
                        Value1 = Val(rsrch.Fields("figure").Value & "")
                    Case 13
                        Value2 = Val(rsrch.Fields("figure").Value & "")
                    Case 14
                        Value3 = Val(rsrch.Fields("figure").Value & "")
                    Case 15
                        Vehicle1 = Val(rsrch.Fields("figure").Value & "")
                    Case 16
                        Valuation1 = Val(rsrch.Fields("figure").Value & "")
                End Select
                rsrch.MoveNext()
            Loop
        End If
        ' The recordset is closed before any output is written; the values above are all the
        ' writer needs.
        rsrch.Close()
        rsrch = Nothing

        '   Open start element
        f1 = "<ScheduleAL>"

        w_writer.WriteLine(f1)
        ' Land comes from slno 3 and building from slno 4. Each Double is turned into text by the
        ' default conversion, which follows the current culture.
        f1 = "<ImmovableAssetLand>" & BankAdd & "</ImmovableAssetLand>"

        w_writer.WriteLine(f1)
        f1 = "<ImmovableAssetBuilding>" & BankID & "</ImmovableAssetBuilding>"
        w_writer.WriteLine(f1)


        'open element 'IE
        f1 = "<MovableAsset>"
        w_writer.WriteLine(f1)

        ' Cash comes from slno 11, jewellery from slno 12 and vehicles from slno 14.
        f1 = "<CashInHand>" & Property1 & "</CashInHand>"
        w_writer.WriteLine(f1)

        f1 = "<JewelleryBullionEtc>" & Value1 & "</JewelleryBullionEtc>"
        w_writer.WriteLine(f1)

        f1 = "<VehiclYachtsBoatsAircrafts>" & Value3 & "</VehiclYachtsBoatsAircrafts>"
        w_writer.WriteLine(f1)


        ' The + operator binds tighter than &, so the five amounts are added before the tags are
        ' joined. Example: 100 + 200 + 50 + 30 + 20 writes 400 as the total.
        f1 = "<TotalImmovablMovablAssets>" & BankAdd + BankID + Property1 + Value1 + Value3 & "</TotalImmovablMovablAssets>"
        w_writer.WriteLine(f1)

        'close element 'IE
        f1 = "</MovableAsset>"
        w_writer.WriteLine(f1)

        ' The liability figure comes from slno 16.
        f1 = "<LiabilityInRelatAssets>" & Valuation1 & "</LiabilityInRelatAssets>"
        w_writer.WriteLine(f1)

        f1 = "</ScheduleAL>"
        w_writer.WriteLine(f1)

        ' Closing the writer flushes the schedule and releases the work file, so a later pass can
        ' open it again.
        w_writer.Close()

    End Sub
    ''' <summary>
    ''' Scans ClientPath for a line containing "&lt;TaxPaid&gt;" whose next line contains StartStr,
    ''' appends that one line to the work file and stops. Nothing is written if no such pair exists.
    ''' Both tests ignore case because of vbTextCompare. ClientPath is only read here.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)
        Dim strtemp As String
        ' fs is the class-level stream shared by every pass. FileMode.Open throws if ClientPath
        ' does not exist.
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()

            ' The line after a TaxPaid line is always consumed. If it lacks StartStr, scanning
            ' resumes after it, so that line is never itself tested for "<TaxPaid>".
            If InStr(strtemp, "<TaxPaid>", vbTextCompare) Then

                strtemp = r_reader1.ReadLine()
                If InStr(strtemp, StartStr, vbTextCompare) Then
                    w_writer.WriteLine(strtemp)
                    Exit Do
                End If

            End If

        Loop
        r_reader1.Close()
        w_writer.Close()

    End Sub
    ''' <summary>
    ''' The prefixing passes turn every "&lt;" into "&lt;ZALVERIXForm:", so closing tags come out as
    ''' "&lt;ZALVERIXForm:/Name&gt;". This pass turns them into "&lt;/ZALVERIXForm:Name&gt;" and gives the
    ''' root and ZALVERIX2 closing tags their own prefixes.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX1()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            ' These are exact comparisons, indentation included. The root closing tag must have no
            ' indentation and the ZALVERIX2 tags exactly two spaces. Any other spacing misses
            ' these checks and falls to the generic replace below, so "
            ' <ZALVERIXForm:/ZALVERIX2>" becomes "    </ZALVERIXForm:ZALVERIX2>".
            If strtemp = "<ZALVERIXForm:/ZALVERIX>" Then
                strtemp = "</ITRETURN:ZALVERIX>"
            End If
            If strtemp = "  <ZALVERIXForm:ZALVERIX2>" Then
                strtemp = "  <ZALVERIX2FORM:ZALVERIX2>"
            End If
            If strtemp = "  <ZALVERIXForm:/ZALVERIX2>" Then
                strtemp = "  </ZALVERIX2FORM:ZALVERIX2>"
            End If
            ' This runs after the three checks above, so a line already rewritten there has no
            ' "<ZALVERIXForm:/" left and passes through unchanged.
            w_writer.WriteLine(Replace(strtemp, "<ZALVERIXForm:/", "</ZALVERIXForm:"))
        Loop
        ' Both streams are closed before the copy, because open handles would stop ClientPath from
        ' being overwritten and the work file from being deleted.
        r_reader1.Close()
        w_writer.Close()
        ' The work file overwrites the client file and is then deleted.
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()
    End Sub

    ''' <summary>
    ''' Keeps the original XML declaration and replaces the original root line with a root that
    ''' declares every namespace prefix the file uses. Every other tag gets the "ZALVERIXForm:" prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        ' The first input line is taken to be the XML declaration and is copied unchanged.
        strtemp = r_reader1.ReadLine()
        w_writer.WriteLine(strtemp)

        strtemp = "<ITRETURN:ZALVERIX xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX2FORM2=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ZALVERIXForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain.xsd"" > "
        w_writer.WriteLine(strtemp)
        ' The original second line, expected to be the old root, is read and dropped; the new root
        ' written above replaces it.
        strtemp = r_reader1.ReadLine()

        ' Example: "<Name>5</Name>" becomes "<ZALVERIXForm:Name>5<ZALVERIXForm:/Name>". The old
        ' root closing "</ZALVERIX>" becomes "<ZALVERIXForm:/ZALVERIX>", which
        ' edfunGeneral_ZALVERIX1 later maps to the ITRETURN closing tag.
        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            ' Closing tags come out here as "<ZALVERIXForm:/Name>", the form that edfunGeneral_ZALVERIX1
            ' rewrites.
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        ' CopyTo with overwrite set replaces ClientPath with the work file, and deleting the work
        ' file leaves it empty for the next appending step.
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()
    End Sub
    ''' <summary>
    ''' Keeps the original declaration line and writes the ZALVERIXMain08 root.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2008()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        strtemp = r_reader1.ReadLine()
        w_writer.WriteLine(strtemp)

        ' Declares the ZALVERIX1FORM to ZALVERIX4FORM, ITRETURN, ZALVERIXForm and xsi prefixes, so
        ' any of them may appear after the prefixing pass.
        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain08.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        w_writer.WriteLine(strtemp)
        ' The old root line is discarded, as in edfunGeneral_ZALVERIX.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            ' Every "<" gets the ZALVERIXForm prefix, so the closing tags still need
            ' edfunGeneral_ZALVERIX1.
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub
    ''' <summary>
    ''' Writes a fixed declaration and the ZALVERIXMain11 root, which also declares the ZALVERIX4SFORM prefix.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2011()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        ' The original declaration is read only to skip it; the fixed UTF-8 declaration is written
        ' instead.
        strtemp = r_reader1.ReadLine()
        strtemp = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"
        w_writer.WriteLine(strtemp)
        strtemp = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIX4SFORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4S"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain11.xsd"">"
        w_writer.WriteLine(strtemp)

        ' Drops the old root line so that only the new root is written.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub

    ''' <summary>
    ''' Writes a fixed UTF-8 declaration and a ZALVERIXMain12 root, drops the original first two
    ''' lines, and prefixes every tag in the rest of the file before copying the result over
    ''' ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2012()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        strtemp = r_reader1.ReadLine()
        strtemp = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"
        w_writer.WriteLine(strtemp)
        strtemp = "<ITRETURN:ZALVERIX xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain12.xsd"">"
        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain12.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"

        w_writer.WriteLine(strtemp)

        ' Discards the original root line.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub
    ''' <summary>
    ''' Prefixes the whole file like the other passes, and also writes each DeductUndChapVIA block
    ''' twice. The first copy has its tags renamed to UsrDeductUndChapVIA and the second keeps the
    ''' original name. Lines containing Section80ID inside a block are dropped from both copies.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2014()
        Dim strtemp As String
        Dim cntr As Integer
        ' ComboBox1's item list serves as the buffer for the block being copied. Clearing it here
        ' means the buffer starts empty for this run.
        ComboBox1.Items.Clear()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        strtemp = r_reader1.ReadLine()
        ' The original declaration is skipped and this fixed one, with standalone="no", is
        ' written.
        strtemp = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        w_writer.WriteLine(strtemp)

        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        ' This shorter root, declaring only ITRETURN, ZALVERIX2FORM, ZALVERIXForm and xsi, is the one
        ' written, because it overwrites the line above.
        strtemp = "<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"

        w_writer.WriteLine(strtemp)

        ' Discards the original root line.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
' The flush below jumps back here to read the line after a finished block, continuing the outer
' loop.
nm:
            strtemp = r_reader1.ReadLine()
            strtemp = Replace(strtemp, "<", "<ZALVERIXForm:")

            ' Replace renames every occurrence, so the opening and closing tags both change.
            ' Example: "<ZALVERIXForm:DeductUndChapVIA>" becomes
            ' "<ZALVERIXForm:UsrDeductUndChapVIA>".
            strtemp = Replace(strtemp, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            ' Trim lets an indented opening tag still start a block.
            If Trim(strtemp) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While r_reader1.Peek() > -1
                    ' Lines have already been prefixed, so the closing tag appears as
                    ' "<ZALVERIXForm:/UsrDeductUndChapVIA>". Trim strips the indentation before the
                    ' comparison.
                    If Trim(strtemp) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        w_writer.WriteLine(strtemp)
                        ComboBox1.Items.Add(strtemp)
                        ' At this point the buffer holds the opening tag, the kept inner lines and
                        ' the closing tag. Each is written again with Usr removed. Example: a
                        ' block of 4 kept lines produces 8 output lines, first the
                        ' UsrDeductUndChapVIA copy and then the DeductUndChapVIA copy.
                        For cntr = 0 To ComboBox1.Items.Count - 1
                            w_writer.WriteLine(Replace(ComboBox1.Items(cntr), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        GoTo nm

                    End If
                    w_writer.WriteLine(strtemp)
                    ComboBox1.Items.Add(strtemp)
' A line read here that contains Section80ID is skipped by reading the next one, so it is neither
' written nor buffered. Lines outside a block are not tested and pass through.
nm2:
                    strtemp = r_reader1.ReadLine()
                    strtemp = Replace(strtemp, "<", "<ZALVERIXForm:")
                    strtemp = Replace(strtemp, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    If InStr(1, strtemp, "Section80ID") Then
                        GoTo nm2
                    End If
                Loop

            End If

            ' Lines outside a block are written here. If the stream ends inside a block, the inner
            ' loop stops on Peek and the last line read is written here, without the buffered
            ' second copy.
            w_writer.WriteLine(strtemp)
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub

    ''' <summary>
    ''' Applies the same deduction regrouping as edfunGeneral_ZALVERIX_2014, using the ZALVERIXMain13 root and
    ''' an ISO-8859-1 declaration.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2013()
        Dim strtemp As String
        Dim cntr As Integer
        ' Empties the buffer used by the block copy below.
        ComboBox1.Items.Clear()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        strtemp = r_reader1.ReadLine()
        ' The input declaration is skipped and replaced by this ISO-8859-1 one.
        strtemp = "<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>"
        w_writer.WriteLine(strtemp)

        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"

        w_writer.WriteLine(strtemp)

        ' Discards the original root line.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
nm:
            strtemp = r_reader1.ReadLine()
            strtemp = Replace(strtemp, "<", "<ZALVERIXForm:")

            strtemp = Replace(strtemp, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            ' From here the block handling matches edfunGeneral_ZALVERIX_2014: lines are written
            ' as read and buffered, then the buffer is rewritten under the original tag name at
            ' the closing tag.
            If Trim(strtemp) = "<ZALVERIXForm:UsrDeductUndChapVIA>" Then
                Do While r_reader1.Peek() > -1
                    If Trim(strtemp) = "<ZALVERIXForm:/UsrDeductUndChapVIA>" Then
                        w_writer.WriteLine(strtemp)
                        ComboBox1.Items.Add(strtemp)
                        For cntr = 0 To ComboBox1.Items.Count - 1
                            w_writer.WriteLine(Replace(ComboBox1.Items(cntr), "UsrDeductUndChapVIA", "DeductUndChapVIA"))
                        Next
                        GoTo nm

                    End If
                    w_writer.WriteLine(strtemp)
                    ComboBox1.Items.Add(strtemp)
' Lines containing Section80ID inside the block are skipped here.
nm2:
                    strtemp = r_reader1.ReadLine()
                    strtemp = Replace(strtemp, "<", "<ZALVERIXForm:")
                    strtemp = Replace(strtemp, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                    If InStr(1, strtemp, "Section80ID") Then
                        GoTo nm2
                    End If
                Loop

            End If

            w_writer.WriteLine(strtemp)
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub

    ''' <summary>
    ''' Works like edfunGeneral_ZALVERIX except for the header: a fixed declaration and the ZALVERIXMain10
    ''' schema location.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2010()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        ' The input declaration is discarded in favour of the fixed ISO-8859-1 one.
        strtemp = r_reader1.ReadLine()
        strtemp = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        w_writer.WriteLine(strtemp)

        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        w_writer.WriteLine(strtemp)
        ' Drops the original root line.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()

    End Sub
    ''' <summary>
    ''' Keeps the original declaration line and writes the ZALVERIXMain09 root.
    ''' </summary>
    Private Sub edfunGeneral_ZALVERIX_2009()
        Dim strtemp As String
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fs1 As New System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append)

        Dim w_writer As New System.IO.StreamWriter(fs1)
        Dim r_reader1 As New System.IO.StreamReader(fs)
        ' The input declaration is copied unchanged.
        strtemp = r_reader1.ReadLine()
        w_writer.WriteLine(strtemp)

        strtemp = "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd"" xmlns:ZALVERIX1FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX1"" xmlns:ZALVERIX2FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX2"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "
        w_writer.WriteLine(strtemp)
        ' Drops the original root line; the ZALVERIXMain09 root above takes its place.
        strtemp = r_reader1.ReadLine()

        Do While r_reader1.Peek() > -1
            strtemp = r_reader1.ReadLine()
            w_writer.WriteLine(Replace(strtemp, "<", "<ZALVERIXForm:"))
        Loop
        r_reader1.Close()
        w_writer.Close()
        Dim f = New IO.FileInfo(ClientPath & "_Dup")
        Dim f2 = f.CopyTo(ClientPath, True)
        f.Delete()


    End Sub

End Class
