' Reads a JSON file, flattens it into pipe-delimited text rows in the grid DGV1, and writes those
' rows to a text file in the application folder. Form1_Load either takes a file path and an output
' name from the command line and reads at once, or leaves the form open for CmdBrowse and CmdRead.
' ASI_ReadiTaxJsonAseDetail parses files that already contain a quoted data wrapper and hands any
' other file to ASI_ReadiTaxJsonAseDetail_New. Both readers clear the grid through Fill_DGV1, add
' rows for metadata, header, partA and each partB section element, and call WriteFile only when
' parsing succeeds. The grid is the state shared between parsing and output: only its second
' column holds text, and WriteFile copies that column line by line to the file named by
' TempFileNm.
Imports System
Imports System.Windows.Forms
Imports System.IO
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class Form1
    Public JSONSs As JsonSerializerSettings
    ''' <summary>
    ''' Base name of the output file that WriteFile creates in the application folder; set from the
    ''' second command-line argument, or to Test when the form starts without arguments.
    ''' </summary>
    Dim TempFileNm As String

    ''' <summary>
    ''' Flattens a file whose JSON may lack the outer data/jsonData wrapper. Unlike
    ''' ASI_ReadiTaxJsonAseDetail, it cuts partB L2 label and data rows at the first AMOUNT column,
    ''' treats paymentOfTaxes sections separately, and builds L1 rows from the name field of each
    ''' label object with a running serial number. Returns an empty string after WriteFile, or an
    ''' error message when parsing fails.
    ''' </summary>
    Public Function ASI_ReadiTaxJsonAseDetail_New(ByVal TempFileName As String) As String
        ' Resets the grid so rows from an earlier read never reach this run's output file.
        Fill_DGV1()
        ' ReadAllText runs before the Try below, so a missing or unreadable path raises an
        ' exception here instead of being turned into a return value.
        Dim FStr As String = System.IO.File.ReadAllText(TempFileName)
        Dim ParaGrph() As String
        Dim offset As Integer
        Dim JOB0, JOB0_SS, JOB1, JOB2, JOB_TaxPaid, JOBb1, JOB_TaxPaayable, JOB_ITC As JObject
        Dim KeyHead, KeyHead1, Li As String

        Dim JAry00, JAry3, JAr, JAry10, JAry12, JAry14, JAry15 As JArray
        Dim Title, L1, L2, L2CD, hdr As String
        Dim ii As Integer
        Dim driver0 As JToken
        Dim driver3 As JToken
        Dim driver10 As JToken
        Dim A2, ItemVal As String

        ' Unless the text contains the literal data:{ with no quotes around data, the whole file
        ' is nested as data.jsonData, so a bare document parses like a wrapped one: {"partA":...}
        ' becomes {"data":{"jsonData":{"partA":...}}}.
        If InStr(FStr, "data:{") = 0 Then
            FStr = "{" & Chr(34) & "data" & Chr(34) & ":{" & Chr(34) & "jsonData" & Chr(34) & ":" & FStr & "}}"
        End If

        If FStr <> "" Then
            ' Strips every character that Chr returns for codes 128 through 254 before parsing.
            For offset = 128 To 254
                FStr = Replace(FStr, Chr(offset), "")
            Next offset

            ' Drops three fixed character sequences, then splits on @#@; the loop below parses
            ' only piece 0, so any text after the first @#@ is ignored.
            ParaGrph = Split(Replace(Replace(Replace(FStr, "â€œ", ""), "â€?", ""), "�?", ""), "@#@")
            For offset = 0 To 0
                FStr = ParaGrph(offset)
                If FStr <> "" Then

                    ' Any failure inside, such as a missing header, partA or partB object, or an
                    ' index past the end of an array, is caught here; its message is returned and
                    ' WriteFile is not called.
                    Try
                        JOB0 = JObject.Parse(FStr)
                        JOB0_SS = JOB0.SelectToken("data")
                        ' Without a data object the file is taken as an error response and its
                        ' error.message is returned; if error is also missing, the resulting
                        ' exception's message is returned by the Catch instead.
                        If Not JOB0_SS Is Nothing Then
                            ' JOB2, the jsonData object, is the root of every lookup that follows.
                            JOB2 = CType(JOB0_SS.SelectToken("jsonData"), JObject)
                        Else
                            Return CType(CType(JOB0.SelectToken("error"), JObject).SelectToken("message"), String)
                        End If

                        ' partB is required, because indexing a missing one throws; a missing
                        ' sections array only skips the section rows further down.
                        JAry00 = JOB2("partB").SelectToken("sections")
                        JAr = JOB2.SelectToken("cdnr")

                        ' metadata is optional; when present it yields four rows of the form
                        ' metadata|key|value, in the fixed order loggedInPan, jsonVersion,
                        ' downloadDate, utilityVersion.
                        If IsNothing(JOB2.SelectToken("metadata")) Then
                        Else
                            JOB1 = JOB2.SelectToken("metadata")

                            KeyHead = ""
                            Dim nv As String

                            nv = CType(JOB2("metadata").SelectToken("loggedInPan"), String)
                            KeyHead = "metadata" & "|" & "loggedInPan" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("jsonVersion"), String)
                            KeyHead = "metadata" & "|" & "jsonVersion" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("downloadDate"), String)
                            KeyHead = "metadata" & "|" & "downloadDate" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("utilityVersion"), String)
                            KeyHead = "metadata" & "|" & "utilityVersion" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                        End If

                        ' The header label row joins every columnLabel entry after
                        ' header|<title>|columnLabel, so labels A and B under title T give
                        ' header|T|columnLabel|A|B. A2 starts unassigned here, which concatenates
                        ' as empty text.
                        JAry12 = JOB2.SelectToken("header").SelectToken("columnLabel")

                        For ii = 0 To JAry12.Count - 1
                            Title = CType(JOB2("header").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("header").SelectToken("columnLabel")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "header" & "|" & Title & "|" & "columnLabel" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        A2 = ""
                        JAry15 = JOB2.SelectToken("header").SelectToken("columnData")

                        ' The data row reuses the columnLabel count, so columnData needs at least
                        ' that many entries: extra entries are ignored and a shorter array throws
                        ' into the Catch.
                        For ii = 0 To JAry12.Count - 1
                            Title = CType(JOB2("header").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("header").SelectToken("columnData")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "header" & "|" & Title & "|" & "columnData" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        Dim L1_CL, L1_CL_H2, L1_CL_H22, L1_CL_e As String
                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        ' partA gives two rows, partA|heading|title|columnLabel|... and the same
                        ' with columnData, each over its own array's length; heading and title are
                        ' read inside the loops, so an empty array leaves them blank in its row.
                        JAry10 = JOB2.SelectToken("partA").SelectToken("columnLabel")
                        For ii = 0 To JAry10.Count - 1
                            L1_CL_H2 = CType(JOB2("partA").SelectToken("heading"), String)
                            L1_CL_H22 = CType(JOB2("partA").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("partA").SelectToken("columnLabel")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "partA|" & L1_CL_H2 & "|" & L1_CL_H22 & "|columnLabel" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        JAry14 = JOB2.SelectToken("partA").SelectToken("columnData")
                        For ii = 0 To JAry14.Count - 1
                            L1_CL_H2 = CType(JOB2("partA").SelectToken("heading"), String)
                            L1_CL_H22 = CType(JOB2("partA").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("partA").SelectToken("columnData")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "partA|" & L1_CL_H2 & "|" & L1_CL_H22 & "|columnData" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        Dim SecKeyL1 As String = ""
                        Dim Name As String = ""
                        ' Each section adds rows for each entry of its elements array, first an L2
                        ' pass and then an L1 pass. Every row has the shape partB|<section
                        ' title>|Sections|<sectionKey>|<section heading>|<element title>|<L1 or
                        ' L2>|<columnLabel or columnData>|cells.
                        If Not JAry00 Is Nothing Then


                            For Each driver0 In JAry00

                                ' Sections without an elements array add no rows.
                                Dim driver4 As JArray = driver0.SelectToken("elements")
                                If Not driver4 Is Nothing Then

                                    For Each driver3 In driver4
                                        Dim JArry30 As JArray
                                        ' Labels come from the element's l2 object when it has
                                        ' one, otherwise from the element itself; an element with
                                        ' neither l1 nor l2 is therefore read by both passes and
                                        ' written once tagged L2 and once tagged L1.
                                        If driver3.SelectToken("l2") Is Nothing Then
                                            JArry30 = driver3.SelectToken("columnLabel")
                                        Else
                                            JArry30 = driver3.SelectToken("l2").SelectToken("columnLabel")
                                        End If
                                        A2 = ""
                                        ' Holds the index of the first label reading AMOUNT after
                                        ' trimming and ignoring case; 0 means no such label, and
                                        ' also results when AMOUNT is the very first label. It
                                        ' restarts at 0 for each element.
                                        Dim fndName As Double = 0
                                        If Not JArry30 Is Nothing Then
                                            For ii = 0 To JArry30.Count - 1
                                                L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                ' Section and element names are assigned only inside
                                                ' this loop, so with an empty label array they keep
                                                ' the values from the previous element.
                                                SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                L1_CL_H22 = CType(driver0.SelectToken("title"), String)

                                                Name = CType(driver3.SelectToken("title"), String)


                                                ItemVal = CType(JArry30(ii), String)
                                                A2 &= "|" & ItemVal
                                                ' The label row stops right after the AMOUNT column:
                                                ' labels Sr, Date, Amount, Remarks give
                                                ' ...|columnLabel|Sr|Date|Amount and fndName = 2.
                                                If UCase(Trim(CType(JArry30(ii), String))) = "AMOUNT" Then
                                                    fndName = ii
                                                    Exit For
                                                End If
                                            Next
                                            ' One label row per element, added even when the label
                                            ' array is empty, in which case the row ends at
                                            ' columnLabel.
                                            KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L2" & "|" & "columnLabel" & A2
                                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                                            Dim JAry4 As JArray
                                            If driver3.SelectToken("l2") Is Nothing Then

                                                JAry4 = driver3.SelectToken("columnData")
                                            Else
                                                JAry4 = driver3.SelectToken("l2").SelectToken("columnData")
                                            End If

                                            A2 = ""
                                            Dim xval As Integer
                                            If Not JAry4 Is Nothing Then
                                                Dim vdat As JArray = JAry4
                                                Dim ArrayStart As Integer = 0

                                                ' Exact, case-sensitive match on the section key.
                                                ' These rows print one cell per entry of the full
                                                ' label array, even past AMOUNT, and are tagged L1
                                                ' although they come from the l2 or plain
                                                ' columnData.
                                                If SecKeyL1 = "paymentOfTaxes" Then
                                                    For Each vals As JToken In vdat
                                                        A2 = ""

                                                        ' Each data row needs at least as many cells as
                                                        ' there are labels; a shorter row throws into the
                                                        ' Catch.
                                                        For xval = 0 To JArry30.Count - 1
                                                            ItemVal = CType(vals(xval), String)
                                                            A2 &= "|" & ItemVal
                                                        Next
                                                        L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                        SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                        L1_CL_H22 = CType(driver0.SelectToken("title"), String)
                                                        Name = CType(driver3.SelectToken("title"), String)
                                                        KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L1" & "|" & "columnData" & A2
                                                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                                                        ArrayStart += 1
                                                    Next
                                                    ' The innermost enclosing loop here is the one over
                                                    ' elements, so this skips the L1 pass: a
                                                    ' paymentOfTaxes element that has label and data
                                                    ' arrays never produces L1 rows.
                                                    Continue For
                                                Else
                                                    For Each vals As JToken In JAry4
                                                        A2 = ""
                                                        ' With no AMOUNT found, fndName becomes the last
                                                        ' label index and every column prints; otherwise
                                                        ' columns 0 to fndName. Continuing the example, a
                                                        ' row 1, a, 500, x gives ...|L2|columnData|1|a|500.
                                                        ' The change happens on the first row and holds for
                                                        ' the rest.
                                                        If fndName = 0.0 Then fndName = (JArry30.Count - 1)
                                                        For xval = 0 To fndName
                                                            ItemVal = CType(vals(xval), String)
                                                            A2 &= "|" & ItemVal
                                                        Next
                                                        ArrayStart += 1
                                                    L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                    SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                    L1_CL_H22 = CType(driver0.SelectToken("title"), String)
                                                    Name = CType(driver3.SelectToken("title"), String)
                                                    KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L2" & "|" & "columnData" & A2

                                                    DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                                                    Next
                                                End If
                                            End If
                                        End If

                                        ' The L1 pass takes labels from l1 when present, otherwise
                                        ' from the element itself.
                                        Dim JArry3 As JArray
                                        If driver3.SelectToken("l1") Is Nothing Then
                                            JArry3 = driver3.SelectToken("columnLabel")
                                        Else
                                            JArry3 = driver3.SelectToken("l1").SelectToken("columnLabel")
                                        End If
                                        A2 = ""
                                        Dim colcounter As Integer = 0
                                        If Not JArry3 Is Nothing Then
                                            For Each dataL1CL As JToken In JArry3
                                                L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)
                                                L1_CL_H22 = CType(driver0.SelectToken("title"), String)

                                                Name = CType(driver3.SelectToken("title"), String)
                                                ' Each label is treated as an object whose name
                                                ' field is printed, and the last label is left out:
                                                ' colcounter ends at label count minus one and also
                                                ' bounds the data columns below. Names Sr, Info,
                                                ' Value give ...|L1|columnLabel|Sr|Info with
                                                ' colcounter = 2.
                                                If colcounter < JArry3.Count - 1 Then
                                                    ItemVal = CType(dataL1CL.SelectToken("name"), String)
                                                    A2 &= "|" & ItemVal
                                                    colcounter += 1
                                                Else
                                                End If
                                            Next

                                            ' The label row is added even when the label array is
                                            ' empty; colcounter then stays 0 and the data rows
                                            ' below get no cells.
                                            KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L1" & "|" & "columnLabel" & A2
                                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                                            Dim JAry30 As JArray
                                            If driver3.SelectToken("l1") Is Nothing Then
                                                JAry30 = driver3.SelectToken("columnData")
                                            Else
                                                JAry30 = driver3.SelectToken("l1").SelectToken("columnData")
                                            End If

                                            Dim xval As Integer
                                            ' Serial number restarting at 1 for each element; it
                                            ' replaces column 0 of every data row, whatever that
                                            ' cell holds.
                                            Dim Slno As Double = 1.0
                                            If Not JAry30 Is Nothing Then

                                                For Each vals As JToken In JAry30
                                                    A2 = ""
                                                    ' Prints columns 0 to colcounter-1, dropping the
                                                    ' last column as the label row does; continuing the
                                                    ' example, rows [9, a, 100] and [7, b, 200] give
                                                    ' |1|a and |2|b.
                                                    For xval = 0 To colcounter - 1
                                                        If xval = 0 Then
                                                            ItemVal = CType(Slno, String)
                                                            Slno += 1
                                                        Else
                                                            ItemVal = CType(vals(xval), String)
                                                        End If
                                                        A2 &= "|" & ItemVal
                                                    Next
                                                    L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                    SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                    L1_CL_H22 = CType(driver0.SelectToken("title"), String)
                                                    Name = CType(driver3.SelectToken("title"), String)
                                                    KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L1" & "|" & "columnData" & A2
                                                    DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                                                Next
                                            End If
                                        End If
                                    Next
                                End If


                            Next
                        End If
                    Catch ex As Exception
                        ' The output file from any earlier run is left as it was, since WriteFile
                        ' is skipped.
                        Return ex.Message
                    End Try
                End If
            Next offset
        End If
        ' Reached only when parsing succeeds or when the first @#@ piece is empty; writes the rows
        ' collected above.
        WriteFile()
        Return ""
    End Function

    ''' <summary>
    ''' Reader called from the command line and from CmdRead. Compared with
    ''' ASI_ReadiTaxJsonAseDetail_New, every label and data row here keeps all columns, all label
    ''' arrays are read as plain values, and no section key gets special handling.
    ''' </summary>
    Public Function ASI_ReadiTaxJsonAseDetail(ByVal TempFileName As String) As String
        Fill_DGV1()
        ' As in the other reader, a read failure here is outside the Try and is not turned into a
        ' return value.
        Dim FStr As String = System.IO.File.ReadAllText(TempFileName)
        Dim ParaGrph() As String
        Dim offset As Integer
        Dim JOB0, JOB0_SS, JOB1, JOB2 As JObject
        Dim KeyHead, KeyHead1, Li As String

        Dim JAry00, JAry3, JAr, JAry10, JAry12, JAry14, JAry15 As JArray
        Dim Title, L1, L2, L2CD, hdr As String
        Dim ii As Integer
        Dim driver0 As JToken
        Dim driver3 As JToken
        Dim driver10 As JToken
        Dim A2, ItemVal As String
        ' The quoted test "data":{ decides the route. When it fails, ASI_ReadiTaxJsonAseDetail_New
        ' re-reads the file from disk and does its own wrapping; its return value is not passed
        ' back, and this method returns an empty string.
        If InStr(FStr, Chr(34) & "data" & Chr(34) & ":{") = 0 Then
            FStr = "{" & Chr(34) & "data" & Chr(34) & ":{" & Chr(34) & "jsonData" & Chr(34) & ":" & FStr & "}}"

            ASI_ReadiTaxJsonAseDetail_New(TempFileName)
            Return ""
        End If


        If FStr <> "" Then
            ' Same cleanup as the other reader: characters for codes 128 to 254 and three fixed
            ' sequences are removed, and only the text before the first @#@ is parsed.
            For offset = 128 To 254
                FStr = Replace(FStr, Chr(offset), "")
            Next offset

            ParaGrph = Split(Replace(Replace(Replace(FStr, "â€œ", ""), "â€?", ""), "�?", ""), "@#@")
            For offset = 0 To 0
                FStr = ParaGrph(offset)
                If FStr <> "" Then

                    Try
                        JOB0 = JObject.Parse(FStr)
                        JOB0_SS = JOB0.SelectToken("data")
                        If Not JOB0_SS Is Nothing Then
                            JOB2 = CType(JOB0_SS.SelectToken("jsonData"), JObject)
                        Else
                            Return CType(CType(JOB0.SelectToken("error"), JObject).SelectToken("message"), String)
                        End If

                        JAry00 = JOB2("partB").SelectToken("sections")
                        JAr = JOB2.SelectToken("cdnr")

                        If IsNothing(JOB2.SelectToken("metadata")) Then
                        Else
                            JOB1 = JOB2.SelectToken("metadata")

                            KeyHead = ""
                            Dim nv As String

                            nv = CType(JOB2("metadata").SelectToken("loggedInPan"), String)
                            KeyHead = "metadata" & "|" & "loggedInPan" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("jsonVersion"), String)
                            KeyHead = "metadata" & "|" & "jsonVersion" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("downloadDate"), String)
                            KeyHead = "metadata" & "|" & "downloadDate" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                            nv = CType(JOB2("metadata").SelectToken("utilityVersion"), String)
                            KeyHead = "metadata" & "|" & "utilityVersion" & "|" & nv
                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                        End If

                        JAry12 = JOB2.SelectToken("header").SelectToken("columnLabel")

                        For ii = 0 To JAry12.Count - 1
                            Title = CType(JOB2("header").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("header").SelectToken("columnLabel")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "header" & "|" & Title & "|" & "columnLabel" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        A2 = ""
                        JAry15 = JOB2.SelectToken("header").SelectToken("columnData")

                        For ii = 0 To JAry12.Count - 1
                            Title = CType(JOB2("header").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("header").SelectToken("columnData")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "header" & "|" & Title & "|" & "columnData" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        Dim L1_CL, L1_CL_H2, L1_CL_H22, L1_CL_e As String
                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        JAry10 = JOB2.SelectToken("partA").SelectToken("columnLabel")
                        For ii = 0 To JAry10.Count - 1
                            L1_CL_H2 = CType(JOB2("partA").SelectToken("heading"), String)
                            L1_CL_H22 = CType(JOB2("partA").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("partA").SelectToken("columnLabel")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "partA|" & L1_CL_H2 & "|" & L1_CL_H22 & "|columnLabel" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        JAry14 = JOB2.SelectToken("partA").SelectToken("columnData")
                        For ii = 0 To JAry14.Count - 1
                            L1_CL_H2 = CType(JOB2("partA").SelectToken("heading"), String)
                            L1_CL_H22 = CType(JOB2("partA").SelectToken("title"), String)
                            ItemVal = CType(JOB2.SelectToken("partA").SelectToken("columnData")(ii), String)
                            A2 &= "|" & ItemVal
                        Next
                        KeyHead = "partA|" & L1_CL_H2 & "|" & L1_CL_H22 & "|columnData" & A2
                        DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                        L1_CL_H22 = ""
                        L1_CL_H2 = ""
                        A2 = ""
                        Dim SecKeyL1 As String = ""
                        Dim Name As String = ""
                        ' Same row keys as in ASI_ReadiTaxJsonAseDetail_New, with an L2 pass then
                        ' an L1 pass per element.
                        If Not JAry00 Is Nothing Then

                            For Each driver0 In JAry00

                                Dim driver4 As JArray = driver0.SelectToken("elements")
                                If Not driver4 Is Nothing Then

                                    For Each driver3 In driver4
                                        Dim JArry30 As JArray
                                        If driver3.SelectToken("l2") Is Nothing Then
                                            JArry30 = driver3.SelectToken("columnLabel")
                                        Else
                                            JArry30 = driver3.SelectToken("l2").SelectToken("columnLabel")
                                        End If
                                        A2 = ""
                                        ' The whole label array is joined here, with no AMOUNT
                                        ' cut-off.
                                        If Not JArry30 Is Nothing Then
                                            For ii = 0 To JArry30.Count - 1
                                                L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                L1_CL_H22 = CType(driver0.SelectToken("title"), String)

                                                Name = CType(driver3.SelectToken("title"), String)


                                                ItemVal = CType(JArry30(ii), String)
                                                A2 &= "|" & ItemVal
                                            Next
                                            KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L2" & "|" & "columnLabel" & A2
                                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                                            Dim JAry4 As JArray
                                            If driver3.SelectToken("l2") Is Nothing Then

                                                JAry4 = driver3.SelectToken("columnData")
                                            Else
                                                JAry4 = driver3.SelectToken("l2").SelectToken("columnData")
                                            End If

                                            A2 = ""
                                            Dim xval As Integer
                                            If Not JAry4 Is Nothing Then
                                                Dim vdat As JArray = JAry4
                                                Dim ArrayStart As Integer = 0
                                                For Each vals As JToken In JAry4
                                                    A2 = ""

                                                    ' Each data row is read by the label count, so every
                                                    ' row needs at least that many cells; a shorter row
                                                    ' throws into the Catch.
                                                    For xval = 0 To JArry30.Count - 1
                                                        ItemVal = CType(vals(xval), String)
                                                        A2 &= "|" & ItemVal
                                                    Next

                                                    ArrayStart += 1
                                                L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                L1_CL_H22 = CType(driver0.SelectToken("title"), String)
                                                Name = CType(driver3.SelectToken("title"), String)
                                                KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L2" & "|" & "columnData" & A2

                                                DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                                                Next
                                            End If
                                        End If

                                        Dim JArry3 As JArray
                                        If driver3.SelectToken("l1") Is Nothing Then
                                            JArry3 = driver3.SelectToken("columnLabel")
                                        Else
                                            JArry3 = driver3.SelectToken("l1").SelectToken("columnLabel")
                                        End If
                                        A2 = ""
                                        If Not JArry3 Is Nothing Then
                                            ' Labels are read as plain values and every column is
                                            ' kept, with no name field, dropped last column or
                                            ' serial number, unlike the L1 pass of
                                            ' ASI_ReadiTaxJsonAseDetail_New.
                                            For ii = 0 To JArry3.Count - 1
                                                L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)
                                                L1_CL_H22 = CType(driver0.SelectToken("title"), String)

                                                Name = CType(driver3.SelectToken("title"), String)

                                                ItemVal = CType(JArry3(ii), String)
                                                A2 &= "|" & ItemVal
                                            Next

                                            KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L1" & "|" & "columnLabel" & A2
                                            DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")

                                            Dim JAry30 As JArray
                                            If driver3.SelectToken("l1") Is Nothing Then
                                                JAry30 = driver3.SelectToken("columnData")
                                            Else
                                                JAry30 = driver3.SelectToken("l1").SelectToken("columnData")
                                            End If

                                            Dim xval As Integer
                                            If Not JAry30 Is Nothing Then

                                                For Each vals As JToken In JAry30
                                                    A2 = ""
                                                    ' Data rows, like the label row, are never cut
                                                    ' short, so each needs as many cells as there are
                                                    ' labels.
                                                    For xval = 0 To JArry3.Count - 1
                                                        ItemVal = CType(vals(xval), String)
                                                        A2 &= "|" & ItemVal
                                                    Next
                                                    L1_CL_H2 = CType(driver0.SelectToken("heading"), String)
                                                    SecKeyL1 = CType(driver0.SelectToken("sectionKey"), String)

                                                    L1_CL_H22 = CType(driver0.SelectToken("title"), String)
                                                    Name = CType(driver3.SelectToken("title"), String)
                                                    KeyHead = "partB" & "|" & L1_CL_H22 & "|" & "Sections" & "|" & SecKeyL1 & "|" & L1_CL_H2 & "|" & Name & "|" & "L1" & "|" & "columnData" & A2
                                                    DGV1.Rows.Add("", KeyHead, "", "", "", "", "", "")
                                                Next
                                            End If
                                        End If
                                    Next
                                End If


                            Next
                        End If
                    Catch ex As Exception
                        Return ex.Message
                    End Try
                End If
            Next offset
        End If
        WriteFile()
        Return ""
    End Function

    ''' <summary>
    ''' FileName is emptied before ShowDialog, so an empty value afterwards means no file was picked
    ''' and TxtPath keeps its text.
    ''' </summary>
    Private Sub CmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowse.Click
        CD.FileName = ""
        CD.ShowDialog()
        If CD.FileName = "" Then
            Exit Sub
        Else
            TxtPath.Text = CD.FileName
        End If
    End Sub


    ''' <summary>
    ''' Ends the application at once.
    ''' </summary>
    Private Sub CmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBack.Click
        End
    End Sub
    ''' <summary>
    ''' Writes the second cell of every grid row, one per line, to &lt;TempFileNm&gt;.txt in the
    ''' application folder through the late-bound Scripting.FileSystemObject COM object.
    ''' </summary>
    Sub WriteFile()
        Dim TmpFl As String = Application.StartupPath & "\" & TempFileNm & ".txt"

        ' An existing file is deleted first, so the output holds only this read's rows.
        If ReportFileStatus(TmpFl) = 1 Then
            Kill(Application.StartupPath & "\" & TempFileNm & ".txt")
        End If
        Dim objfs As Object = CreateObject("scripting.filesystemobject")
        Dim objts As Object = objfs.CreateTextFile(Application.StartupPath & "\" & TempFileNm & ".txt")
        Dim Fs As String
        ' Rows come out in the order they were added: metadata when present, header, partA, then
        ' partB sections.
        For offset As Integer = 0 To DGV1.Rows.Count - 1
            Fs = ""
            ' A fixed three-character sequence is replaced by space-hyphen-space before each line
            ' is written.
            Fs = Replace(DGV1.Rows.Item(offset).Cells(1).Value, " � ", " - ")
            objts.WriteLine(Fs)
        Next offset
        objts.close()
    End Sub
    ''' <summary>
    ''' Returns 1 when the file exists and 0 otherwise, as an untyped value; WriteFile compares it
    ''' with 1.
    ''' </summary>
    Function ReportFileStatus(ByVal filespec) '-------Checks if the target file exists
        Dim fso, msg
        fso = CreateObject("Scripting.FileSystemObject")
        If (fso.FileExists(filespec)) Then
            msg = 1
        Else
            msg = 0
        End If
        ReportFileStatus = msg
    End Function
    ''' <summary>
    ''' Rebuilds the grid from scratch with eight text columns. Only column 1 ever gets text, so the
    ''' seven others are 5 pixels wide and column 1 takes the rest less 5: a grid 800 pixels wide
    ''' gives column 1 a width of 800 - 35 - 5 = 760.
    ''' </summary>
    Sub Fill_DGV1()
        DGV1.Rows.Clear()
        DGV1.Columns.Clear()
        DGV1.Columns.Add("Name", "Field0")
        DGV1.Columns.Add("Field1", "Field1")
        DGV1.Columns.Add("Field2", "Field2")
        DGV1.Columns.Add("Field3", "Field3")
        DGV1.Columns.Add("Field4", "Field4")
        DGV1.Columns.Add("Field5", "Field5")
        DGV1.Columns.Add("Field6", "Field6")
        DGV1.Columns.Add("Field7", "Field7")
        DGV1.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSkyBlue
        DGV1.Columns.Item(0).Width = 5
        DGV1.Columns.Item(2).Width = 5
        DGV1.Columns.Item(3).Width = 5
        DGV1.Columns.Item(4).Width = 5
        DGV1.Columns.Item(5).Width = 5
        DGV1.Columns.Item(6).Width = 5
        DGV1.Columns.Item(7).Width = 5
        DGV1.Columns.Item(1).Width = DGV1.Width - (DGV1.Columns.Item(0).Width) - DGV1.Columns.Item(2).Width - DGV1.Columns.Item(3).Width - DGV1.Columns.Item(4).Width - DGV1.Columns.Item(5).Width - DGV1.Columns.Item(6).Width - DGV1.Columns.Item(7).Width - 5
        ' Rows wrap and grow to fit long keys.
        DGV1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DGV1.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
        ' Hides the blank new-row line, so Rows.Count in WriteFile counts only rows added by the
        ' readers.
        DGV1.AllowUserToAddRows = False
        DGV1.Columns(0).ReadOnly = True
    End Sub

    Sub FillData_DGV1()
    End Sub

    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub


    ''' <summary>
    ''' With arguments, the first is the JSON path and the second the output name; whenever any
    ''' argument is given, a second one is needed, because index 1 is read with no check.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If My.Application.CommandLineArgs.Count > 0 Then
            TxtPath.Text = My.Application.CommandLineArgs(0)
            TempFileNm = My.Application.CommandLineArgs(1)
            ' This run reads the file and then End stops the process, so the form is never used.
            Me.Visible = False
            Fill_DGV1()
            ASI_ReadiTaxJsonAseDetail(TxtPath.Text)
            End
        Else
            ' Interactive runs always write Test.txt.
            TempFileNm = "Test"

        End If

        ' Sets up the empty grid columns for the interactive form.
        Fill_DGV1()
    End Sub

    ''' <summary>
    ''' Reads the file named in TxtPath and then ends the application; the returned error message is
    ''' not displayed, so a failed read shows only as an output file left unchanged.
    ''' </summary>
    Private Sub CmdRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRead.Click
        ASI_ReadiTaxJsonAseDetail(TxtPath.Text)
        End
    End Sub


End Class
