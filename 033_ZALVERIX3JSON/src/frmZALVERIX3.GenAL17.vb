' Appends a Schedule AL block of XML elements to the file at ClientPath plus "_Dup", built from
' the client's Sch_AL rows in ret_taxauditnew. One query loads each row's figure into a local
' chosen by its slno. The method then decides whether to write anything at all; if so, it emits
' immovable details, movable assets, interests held in firms and the liability total, in that
' fixed order. Immovable and interest entries come from draining loops, and each pass re-queries
' one slno for its text fields. Year-dependent flags come from the first four characters of
' Glyear, and the writer is closed on both the written and the skipped paths.
Imports System.IO
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads Glcode, Glyear, ClientPath and Connection2 from the form, so Connection2 must already
    ''' be open when this runs, because every query here uses it directly.
    ''' </summary>
    Private Sub GenAL17()

        ' FileMode.Append creates the file if it is missing and otherwise writes after the
        ' existing content, so lines already in the file are kept and this schedule follows them.
        Dim fs1 As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim sw1 As StreamWriter = New StreamWriter(fs1)
        ' strin holds each fixed element just before it is written and is reused for all of them.
        Dim strin As String = ""

        'Schedule AL start

        Dim rs4 As New ADODB.Recordset
        ' imtype carries the slno picked by a draining loop into that pass's follow-up query, so
        ' it must be set before each reopen of rs4.
        Dim imtype As Integer
        ' Each schfN holds the figure of the row whose slno equals N, except schf1 and schf2,
        ' which hold slno 3 and 4. All start at 0, and every test below treats a zero as no entry,
        ' so a row whose figure is 0 or non-numeric counts as absent.
        Dim schf1 As Double = 0
        Dim schf2 As Double = 0
        Dim schf7 As Double = 0
        Dim schf8 As Double = 0
        Dim schf9 As Double = 0
        Dim schf10 As Double = 0
        Dim schf11 As Double = 0
        Dim schf12 As Double = 0
        Dim schf13 As Double = 0
        Dim schf14 As Double = 0
        Dim schf15 As Double = 0
        Dim schf16 As Double = 0
        Dim schf25 As Double = 0
        Dim schf26 As Double = 0
        Dim schf27 As Double = 0
        Dim schf29 As Double = 0
        Dim schf30 As Double = 0
        Dim schf31 As Double = 0
        Dim schf32 As Double = 0
        Dim schf33 As Double = 0
        Dim schf60 As Double = 0
        Dim schf61 As Double = 0
        Dim schf62 As Double = 0
        Dim schf63 As Double = 0
        Dim schf64 As Double = 0
        Dim schf65 As Double = 0
        Dim schf66 As Double = 0
        Dim schf67 As Double = 0
        Dim schf68 As Double = 0
        Dim schf69 As Double = 0

        ' slno 50 to 59 join 3, 4, 25, 26 and 27 as immovable-property slots in the first draining
        ' loop.
        Dim schf50 As Double = 0
        Dim schf51 As Double = 0
        Dim schf52 As Double = 0
        Dim schf53 As Double = 0
        Dim schf54 As Double = 0
        Dim schf55 As Double = 0
        Dim schf56 As Double = 0
        Dim schf57 As Double = 0
        Dim schf58 As Double = 0
        Dim schf59 As Double = 0


        ' slno 101 to 115 are further immovable slots, and the gate below gives them a branch of
        ' their own.
        Dim schf101 As Double = 0
        Dim schf102 As Double = 0
        Dim schf103 As Double = 0
        Dim schf104 As Double = 0
        Dim schf105 As Double = 0
        Dim schf106 As Double = 0
        Dim schf107 As Double = 0
        Dim schf108 As Double = 0
        Dim schf109 As Double = 0
        Dim schf110 As Double = 0
        Dim schf111 As Double = 0
        Dim schf112 As Double = 0
        Dim schf113 As Double = 0
        Dim schf114 As Double = 0
        Dim schf115 As Double = 0

        ' A client-side cursor makes RecordCount return the real row count that the test below
        ' relies on.
        rs4.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only this client's Sch_AL rows are read. Glcode is trimmed and its quotes are doubled so
        ' it stays inside the SQL literal. The mode arguments are a static cursor with
        ' optimistic locking.
        rs4.Open("select * from ret_taxauditnew where code = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL'" + " order by slno", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no rows, every schf stays 0 and the gate below jumps straight to L2.
        If rs4.RecordCount > 0 Then
            rs4.MoveFirst()
            While (rs4.EOF <> True)
                ' Appending "" turns a Null field into an empty string before Val, so a missing
                ' slno becomes 0 and matches no branch; Val reads only the leading numeric part,
                ' so "12abc" gives 12.
                Dim slnum As Double = Val(rs4.Fields("slno").Value & "")
                ' Each listed slno maps to exactly one variable, and any other slno is read and
                ' ignored. When two rows share an slno, the one that comes later in the recordset
                ' overwrites the figure.
                If slnum = 3 Then
                    schf1 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 4 Then
                    schf2 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 7 Then
                    schf7 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 8 Then
                    schf8 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 9 Then
                    schf9 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 10 Then
                    schf10 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 11 Then
                    schf11 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 12 Then
                    schf12 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 13 Then
                    schf13 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 14 Then
                    schf14 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 15 Then
                    schf15 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 16 Then
                    schf16 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 25 Then
                    schf25 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 26 Then
                    schf26 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 27 Then
                    schf27 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 29 Then
                    schf29 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 30 Then
                    schf30 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 31 Then
                    schf31 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 32 Then
                    schf32 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 33 Then
                    schf33 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 60 Then
                    schf60 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 61 Then
                    schf61 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 62 Then
                    schf62 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 63 Then
                    schf63 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 64 Then
                    schf64 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 65 Then
                    schf65 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 66 Then
                    schf66 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 67 Then
                    schf67 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 68 Then
                    schf68 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 69 Then
                    schf69 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 50 Then
                    schf50 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 51 Then
                    schf51 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 52 Then
                    schf52 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 53 Then
                    schf53 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 54 Then
                    schf54 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 55 Then
                    schf55 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 56 Then
                    schf56 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 57 Then
                    schf57 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 58 Then
                    schf58 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 59 Then
                    schf59 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 101 Then
                    schf101 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 102 Then
                    schf102 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 103 Then
                    schf103 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 104 Then
                    schf104 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 105 Then
                    schf105 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 106 Then
                    schf106 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 107 Then
                    schf107 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 108 Then
                    schf108 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 109 Then
                    schf109 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 110 Then
                    schf110 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 111 Then
                    schf111 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 112 Then
                    schf112 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 113 Then
                    schf113 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 114 Then
                    schf114 = Val(rs4.Fields("figure").Value & "")
                ElseIf slnum = 115 Then
                    schf115 = Val(rs4.Fields("figure").Value & "")
                End If
                rs4.MoveNext()
            End While

        End If
        ' Closing here lets the same Recordset object be reopened for each per-slno query below,
        ' since ADO raises an error when Open is called on a recordset that is already open.
        rs4.Close()

        ' Both branches of this gate are empty and serve only to avoid the jump. Output happens
        ' when any figure in the first set (slno 3, 4, 7 to 16, 25 to 27, 29 to 33, 50 to 69) or
        ' any in 101 to 115 is nonzero, and the four-digit year is at least 2017. For example,
        ' only schf16 = 5000 with year 2018 passes, and it writes a block with zero movable assets
        ' and a liability of 5000.
        If (schf1 <> 0 Or schf2 <> 0 Or schf7 <> 0 Or schf8 <> 0 Or schf9 <> 0 Or schf10 <> 0 Or schf11 <> 0 Or schf12 <> 0 Or schf13 <> 0 Or schf14 <> 0 Or schf15 <> 0 Or schf16 <> 0 Or schf25 <> 0 Or schf26 <> 0 Or schf27 <> 0 Or schf29 <> 0 Or schf30 <> 0 Or schf31 <> 0 Or schf32 <> 0 Or schf33 <> 0 Or schf60 <> 0 Or schf61 <> 0 Or schf62 <> 0 Or schf63 <> 0 Or schf64 <> 0 Or schf65 <> 0 Or schf66 <> 0 Or schf67 <> 0 Or schf68 <> 0 Or schf69 <> 0 Or schf50 <> 0 Or schf51 <> 0 Or schf52 <> 0 Or schf53 <> 0 Or schf54 <> 0 Or schf55 <> 0 Or schf56 <> 0 Or schf57 <> 0 Or schf58 <> 0 Or schf59 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        ElseIf (schf101 <> 0 Or schf102 <> 0 Or schf103 <> 0 Or schf104 <> 0 Or schf105 <> 0 Or schf106 <> 0 Or schf107 <> 0 Or schf108 <> 0 Or schf109 <> 0 Or schf110 <> 0 Or schf111 <> 0 Or schf112 <> 0 Or schf113 <> 0 Or schf114 <> 0 Or schf115 <> 0) And Val(Mid(Glyear, 1, 4)) >= 2017 Then
        Else
            ' L2 only closes the writer, so on this path the file is opened in append mode and
            ' closed with nothing added to it.
            GoTo L2
        End If

        ' Everything from here to the closing tag is written in a fixed element order, and moving
        ' a section changes the order in the output.
        strin = "<ScheduleAL>"
        sw1.WriteLine(strin)

        ' immest carries the figure of the slot being drained into the Amount element written in
        ' the same pass.
        Dim immest As Double = 0
        ' The immovable slots are slno 3, 4, 25 to 27, 50 to 59 and 101 to 115. A nonzero sum
        ' takes the path that writes details, and a zero sum takes the N path.
        If (schf1 + schf2 + schf25 + schf26 + schf27 + schf50 + schf51 + schf52 + schf53 + schf54 + schf55 + schf56 + schf57 + schf58 + schf59 + schf101 + schf102 + schf103 + schf104 + schf105 + schf106 + schf107 + schf108 + schf109 + schf110 + schf111 + schf112 + schf113 + schf114 + schf115) <> 0 Then
            ' Val(Mid(Glyear, 1, 4)) takes the first four characters as the year, so "2018-19"
            ' gives 2018. The flag element therefore appears for 2018 and earlier and is dropped
            ' from 2019 on, while the detail loop runs regardless of year.
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                strin = "<ImmovableFlag>Y</ImmovableFlag>"
                sw1.WriteLine(strin)
            End If

            ' Each pass takes the first nonzero slot in the order below, records its slno and
            ' figure, and zeroes it so the next pass moves on. For example, schf1 = 500000 and
            ' schf26 = 200000 give slno 3 on pass one and slno 26 on pass two, then exit on pass
            ' three. The loop consumes these variables, so they are all 0 afterwards.
            While (1 = 1)
                ' schf1 and schf2 map back to slno 3 and 4 here, matching how they were loaded.
                If schf1 <> 0 Then
                    imtype = 3
                    immest = schf1
                    schf1 = 0
                ElseIf schf2 <> 0 Then
                    imtype = 4
                    immest = schf2
                    schf2 = 0
                ElseIf schf25 <> 0 Then
                    imtype = 25
                    immest = schf25
                    schf25 = 0
                ElseIf schf26 <> 0 Then
                    imtype = 26
                    immest = schf26
                    schf26 = 0
                ElseIf schf27 <> 0 Then
                    imtype = 27
                    immest = schf27
                    schf27 = 0
                ElseIf schf50 <> 0 Then
                    imtype = 50
                    immest = schf50
                    schf50 = 0
                ElseIf schf51 <> 0 Then
                    imtype = 51
                    immest = schf51
                    schf51 = 0
                ElseIf schf52 <> 0 Then
                    imtype = 52
                    immest = schf52
                    schf52 = 0
                ElseIf schf53 <> 0 Then
                    imtype = 53
                    immest = schf53
                    schf53 = 0
                ElseIf schf54 <> 0 Then
                    imtype = 54
                    immest = schf54
                    schf54 = 0
                ElseIf schf55 <> 0 Then
                    imtype = 55
                    immest = schf55
                    schf55 = 0
                ElseIf schf56 <> 0 Then
                    imtype = 56
                    immest = schf56
                    schf56 = 0
                ElseIf schf57 <> 0 Then
                    imtype = 57
                    immest = schf57
                    schf57 = 0
                ElseIf schf58 <> 0 Then
                    imtype = 58
                    immest = schf58
                    schf58 = 0
                ElseIf schf59 <> 0 Then
                    imtype = 59
                    immest = schf59
                    schf59 = 0
                ElseIf schf101 <> 0 Then
                    imtype = 101
                    immest = schf101
                    schf101 = 0
                ElseIf schf102 <> 0 Then
                    imtype = 102
                    immest = schf102
                    schf102 = 0
                ElseIf schf103 <> 0 Then
                    imtype = 103
                    immest = schf103
                    schf103 = 0
                ElseIf schf104 <> 0 Then
                    imtype = 104
                    immest = schf104
                    schf104 = 0
                ElseIf schf105 <> 0 Then
                    imtype = 105
                    immest = schf105
                    schf105 = 0
                ElseIf schf106 <> 0 Then
                    imtype = 106
                    immest = schf106
                    schf106 = 0
                ElseIf schf107 <> 0 Then
                    imtype = 107
                    immest = schf107
                    schf107 = 0
                ElseIf schf108 <> 0 Then
                    imtype = 108
                    immest = schf108
                    schf108 = 0
                ElseIf schf109 <> 0 Then
                    imtype = 109
                    immest = schf109
                    schf109 = 0
                ElseIf schf110 <> 0 Then
                    imtype = 110
                    immest = schf110
                    schf110 = 0
                ElseIf schf111 <> 0 Then
                    imtype = 111
                    immest = schf111
                    schf111 = 0
                ElseIf schf112 <> 0 Then
                    imtype = 112
                    immest = schf112
                    schf112 = 0
                ElseIf schf113 <> 0 Then
                    imtype = 113
                    immest = schf113
                    schf113 = 0
                ElseIf schf114 <> 0 Then
                    imtype = 114
                    immest = schf114
                    schf114 = 0
                ElseIf schf115 <> 0 Then
                    imtype = 115
                    immest = schf115
                    schf115 = 0
                Else
                    ' This is the loop's only exit, and it is reached because every branch above
                    ' zeroes the slot it picks.
                    Exit While
                End If

                'Schedule AL assets

                rs4.Open("select * from ret_taxauditnew where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL' and slno = " & imtype, Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' The client cursor location set at the top still applies after reopening, so
                ' RecordCount is exact. If the row is gone by now, nothing is written for that
                ' slot, but the slot stays zeroed. If several rows share the slno, only the first
                ' row's text fields are used, while immest keeps the figure taken during loading.
                If rs4.RecordCount > 0 Then

                    ' Each drained slot with a matching row yields one ImmovableDetails element
                    ' holding a description, an address group and the amount.
                    sw1.WriteLine("<ImmovableDetails>")
                    ' SecurityElement.Escape replaces &, <, >, quotes and apostrophes with XML
                    ' entities, so a free-text description stays within its element.
                    sw1.WriteLine("<Description>" & System.Security.SecurityElement.Escape(rs4.Fields("descr2").Value & "") & "</Description>")

                    sw1.WriteLine("<AddressAL>")
                    ' Each of the eight address parts is written only when non-empty, and a Null
                    ' becomes "" through the concatenation, so it is omitted. The AddressAL
                    ' wrapper is always written, even when all parts are empty.
                    If (rs4.Fields("Add1").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceNo>" & rs4.Fields("Add1").Value & "</ResidenceNo>")
                    End If
                    If (rs4.Fields("Add2").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceName>" & rs4.Fields("Add2").Value & "</ResidenceName>")
                    End If
                    If (rs4.Fields("Add3").Value & "") <> "" Then
                        sw1.WriteLine("<RoadOrStreet>" & rs4.Fields("Add3").Value & "</RoadOrStreet>")
                    End If
                    If (rs4.Fields("Add4").Value & "") <> "" Then
                        sw1.WriteLine("<LocalityOrArea>" & rs4.Fields("Add4").Value & "</LocalityOrArea>")
                    End If
                    If (rs4.Fields("Add5").Value & "") <> "" Then
                        sw1.WriteLine("<CityOrTownOrDistrict>" & rs4.Fields("Add5").Value & "</CityOrTownOrDistrict>")
                    End If
                    If (rs4.Fields("Add6").Value & "") <> "" Then
                        sw1.WriteLine("<StateCode>" & rs4.Fields("Add6").Value & "</StateCode>")
                    End If
                    If (rs4.Fields("Add7").Value & "") <> "" Then
                        sw1.WriteLine("<CountryCode>" & rs4.Fields("Add7").Value & "</CountryCode>")
                    End If
                    If (rs4.Fields("Add8").Value & "") <> "" Then
                        sw1.WriteLine("<PinCode>" & rs4.Fields("Add8").Value & "</PinCode>")
                    End If
                    sw1.WriteLine("</AddressAL>")
                    ' The amount is the Double from the load step turned into a string with the
                    ' default conversion, so 250000 prints as 250000 with no separators.
                    sw1.WriteLine("<Amount>" & immest & "</Amount>")

                    sw1.WriteLine("</ImmovableDetails>")
                End If
                ' Closing after every pass, whether a row was found or not, is needed because the
                ' next pass reopens rs4.
                rs4.Close()
            End While

        Else
            ' The N flag follows the same year rule as the Y flag and is written only for years
            ' before 2019.
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                strin = "<ImmovableFlag>N</ImmovableFlag>"
                sw1.WriteLine(strin)
            End If
        End If

        ' Once the gate passes, the movable asset group is always written, and any slot with no
        ' row prints as 0.
        strin = "<MovableAsset>"
        sw1.WriteLine(strin)

        ' slno 7 to 14 map in order to these eight elements.
        strin = "<DepositsInBank>" & schf7 & "</DepositsInBank>"
        sw1.WriteLine(strin)

        strin = "<SharesAndSecurities>" & schf8 & "</SharesAndSecurities>"
        sw1.WriteLine(strin)

        strin = "<InsurancePolicies>" & schf9 & "</InsurancePolicies>"
        sw1.WriteLine(strin)

        strin = "<LoansAndAdvancesGiven>" & schf10 & "</LoansAndAdvancesGiven>"
        sw1.WriteLine(strin)

        strin = "<CashInHand>" & schf11 & "</CashInHand>"
        sw1.WriteLine(strin)

        strin = "<JewelleryBullionEtc>" & schf12 & "</JewelleryBullionEtc>"
        sw1.WriteLine(strin)

        strin = "<ArchCollDrawPaintSulpArt>" & schf13 & "</ArchCollDrawPaintSulpArt>"
        sw1.WriteLine(strin)

        strin = "<VehiclYachtsBoatsAircrafts>" & schf14 & "</VehiclYachtsBoatsAircrafts>"
        sw1.WriteLine(strin)

        strin = "</MovableAsset>"
        sw1.WriteLine(strin)

        ' intrsgo plays the same role for firm-interest entries that immest plays for immovable
        ' ones.
        Dim intrsgo As Double = 0
        ' The interest slots are slno 29 to 33 and 60 to 69, and their sum chooses between
        ' detailed entries with a Y flag and the N flag.
        If (schf29 + schf30 + schf31 + schf32 + schf33 + schf60 + schf61 + schf62 + schf63 + schf64 + schf65 + schf66 + schf67 + schf68 + schf69) <> 0 Then
            ' Unlike ImmovableFlag, this Y flag is written for every year that passed the gate.
            strin = "<InterstAOPFlag>Y</InterstAOPFlag>"
            sw1.WriteLine(strin)

            ' This loop drains the interest slots the same way as the immovable loop, zeroing one
            ' slot per pass and exiting once all fifteen are zero.
            While (1 = 1)
                If schf29 <> 0 Then
                    imtype = 29
                    intrsgo = schf29
                    schf29 = 0
                ElseIf schf30 <> 0 Then
                    imtype = 30
                    intrsgo = schf30
                    schf30 = 0
                ElseIf schf31 <> 0 Then
                    imtype = 31
                    intrsgo = schf31
                    schf31 = 0
                ElseIf schf32 <> 0 Then
                    imtype = 32
                    intrsgo = schf32
                    schf32 = 0
                ElseIf schf33 <> 0 Then
                    imtype = 33
                    intrsgo = schf33
                    schf33 = 0
                ElseIf schf60 <> 0 Then
                    imtype = 60
                    intrsgo = schf60
                    schf60 = 0
                ElseIf schf61 <> 0 Then
                    imtype = 61
                    intrsgo = schf61
                    schf61 = 0
                ElseIf schf62 <> 0 Then
                    imtype = 62
                    intrsgo = schf62
                    schf62 = 0
                ElseIf schf63 <> 0 Then
                    imtype = 63
                    intrsgo = schf63
                    schf63 = 0
                ElseIf schf64 <> 0 Then
                    imtype = 64
                    intrsgo = schf64
                    schf64 = 0
                ElseIf schf65 <> 0 Then
                    imtype = 65
                    intrsgo = schf65
                    schf65 = 0
                ElseIf schf66 <> 0 Then
                    imtype = 66
                    intrsgo = schf66
                    schf66 = 0
                ElseIf schf67 <> 0 Then
                    imtype = 67
                    intrsgo = schf67
                    schf67 = 0
                ElseIf schf68 <> 0 Then
                    imtype = 68
                    intrsgo = schf68
                    schf68 = 0
                ElseIf schf69 <> 0 Then
                    imtype = 69
                    intrsgo = schf69
                    schf69 = 0
                Else
                    Exit While
                End If

                ' Re-reads the chosen slno row for its firm name, address and descr8 fields, with
                ' the same single-row and closed-recordset rules as the immovable query.
                rs4.Open("select * from ret_taxauditnew where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type='Sch_AL' and slno = " & imtype, Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs4.RecordCount > 0 Then
                    sw1.WriteLine("<InterestHeldInaAsset>")
                    ' descr2 is the same column that supplies Description for immovable entries;
                    ' here it fills NameOfFirm.
                    sw1.WriteLine("<NameOfFirm>" & rs4.Fields("descr2").Value & "</NameOfFirm>")


                    sw1.WriteLine("<AddressAL>")
                    If (rs4.Fields("Add1").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceNo>" & rs4.Fields("Add1").Value & "</ResidenceNo>")
                    End If
                    If (rs4.Fields("Add2").Value & "") <> "" Then
                        sw1.WriteLine("<ResidenceName>" & rs4.Fields("Add2").Value & "</ResidenceName>")
                    End If
                    If (rs4.Fields("Add3").Value & "") <> "" Then
                        sw1.WriteLine("<RoadOrStreet>" & rs4.Fields("Add3").Value & "</RoadOrStreet>")
                    End If
                    If (rs4.Fields("Add4").Value & "") <> "" Then
                        sw1.WriteLine("<LocalityOrArea>" & rs4.Fields("Add4").Value & "</LocalityOrArea>")
                    End If
                    If (rs4.Fields("Add5").Value & "") <> "" Then
                        sw1.WriteLine("<CityOrTownOrDistrict>" & rs4.Fields("Add5").Value & "</CityOrTownOrDistrict>")
                    End If
                    If (rs4.Fields("Add6").Value & "") <> "" Then
                        sw1.WriteLine("<StateCode>" & rs4.Fields("Add6").Value & "</StateCode>")
                    End If
                    If (rs4.Fields("Add7").Value & "") <> "" Then
                        sw1.WriteLine("<CountryCode>" & rs4.Fields("Add7").Value & "</CountryCode>")
                    End If
                    If (rs4.Fields("Add8").Value & "") <> "" Then
                        sw1.WriteLine("<PinCode>" & rs4.Fields("Add8").Value & "</PinCode>")
                    End If
                    sw1.WriteLine("</AddressAL>")
                    ' PanOfFirm is optional and is omitted when descr8 is Null or empty, while the
                    ' address group and investment amount are always written.
                    If (rs4.Fields("descr8").Value & "") <> "" Then
                        sw1.WriteLine("<PanOfFirm>" & rs4.Fields("descr8").Value & "" & "</PanOfFirm>")

                    End If
                    ' AssesseInvestment takes the slot figure kept from the load step, not a value
                    ' from this second query.
                    sw1.WriteLine("<AssesseInvestment>" & intrsgo & "</AssesseInvestment>")
                    sw1.WriteLine("</InterestHeldInaAsset>")
                End If
                ' Closes rs4 before the next pass reopens it, which also leaves it closed when the
                ' loop exits.
                rs4.Close()
            End While
        Else
            ' The N flag for interests uses a different cut-off and is written only for years
            ' before 2018. For 2018 and later, a schedule with no interests carries no
            ' InterstAOPFlag at all.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                strin = "<InterstAOPFlag>N</InterstAOPFlag>"
                sw1.WriteLine(strin)
            End If
        End If

        ' slno 16 supplies the liability total, which is written last inside the schedule whether
        ' it is zero or not.
        strin = "<LiabilityInRelatAssets>" & schf16 & "</LiabilityInRelatAssets>"
        sw1.WriteLine(strin)
        strin = "</ScheduleAL>"
        sw1.WriteLine(strin)
' Both the full path and the early jump land here, so the writer is closed, and its buffered lines
' flushed, exactly once.
L2:
        ' Closing the StreamWriter also closes fs1, because the writer owns the stream passed to
        ' its constructor.
        sw1.Close()

    End Sub
End Class
