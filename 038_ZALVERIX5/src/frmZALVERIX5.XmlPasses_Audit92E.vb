' Rewrites a client XML file at ClientPath by way of a working copy at ClientPath & "_Dup", and
' adds audit and business-income elements to that copy. RemoveRows_Xml cleans every line into a
' fresh copy and then copies it back over the original. EditXmlFile starts a new copy with the
' original's lines up to the first one containing <OrgFirmInfo>. edfunGeneral_OTNew, Fill92E and
' Fill_Bus_2019 open the copy in Append mode, so the order in which they are called sets the order
' of the elements. The methods share the fs field, ClientPath, Glcode, GlYear and the con
' connection.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub RemoveRows_Xml()
        Dim fs As New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
        Dim ftemp As System.IO.FileInfo
        ' Any leftover working copy is removed first, because FileMode.CreateNew below throws if
        ' the file already exists.
        ftemp = New System.IO.FileInfo(ClientPath & "_Dup")
        If ftemp.Exists = True Then ftemp.Delete()
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim SPos, FPos As Integer
        Dim JJ1, JJ2, valtemp As String
        ' JJ1 and JJ2 are the two default-namespace attributes that are stripped from each line,
        ' compared without regard to case.
        JJ1 = "xmlns=" & Chr(34) & "http://incometaxindiaefiling.gov.in/ZALVERIX5" & Chr(34)
        JJ2 = "xmlns=" & Chr(34) & "http://incometaxindiaefiling.gov.in/Corpmaster" & Chr(34)
        Do While sr.Peek > -1
            valtemp = sr.ReadLine()
            ' Every occurrence is renamed before the tests below, so a bare <NewDataSet> root line
            ' is written out as <ZALVERIX>.
            If InStr(valtemp, "NewDataSet", CompareMethod.Text) Then
                valtemp = Replace(valtemp, "NewDataSet", "ZALVERIX")
            End If
            If valtemp <> "<NewDataSet>" And valtemp <> "</NewDataSet>" Then
                If InStr(valtemp, JJ1, CompareMethod.Text) Then
                    valtemp = Replace(valtemp, JJ1, "")
                End If
                If InStr(valtemp, JJ2, CompareMethod.Text) Then
                    valtemp = Replace(valtemp, JJ2, "")
                End If
                If InStr(valtemp, "NewDataSet", CompareMethod.Text) Then
                    valtemp = Replace(valtemp, "NewDataSet ", "ITRETURN:ZALVERIX")
                End If
                ' Only the first time part on a line is removed. For example,
                ' "<Dt>2019-04-01T00:00:00</Dt>" gives SPos 15 and FPos 23, which leaves
                ' "<Dt>2019-04-01</Dt>".
                If InStr(valtemp, "T00:00:00", CompareMethod.Text) Then
                    SPos = InStr(valtemp, "T00:", CompareMethod.Text)
                    FPos = InStr(SPos, valtemp, "<", CompareMethod.Text)
                    valtemp = Mid(valtemp, 1, SPos - 1) & Mid(valtemp, FPos)
                    sw.WriteLine(valtemp)
                Else
                    sw.WriteLine(valtemp)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
        Dim tfile As System.IO.FileInfo

        ' The cleaned copy replaces the original, because overwrite is True, and the copy is then
        ' deleted.
        tfile = ftemp.CopyTo(ClientPath, True)
        ftemp.Delete()
    End Sub

    Private Sub EditXmlFile()
        ' The file is opened through the shared fs field, not a local variable.
        fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim ftemp As System.IO.FileInfo
        ftemp = New System.IO.FileInfo(ClientPath & "_Dup")
        If ftemp.Exists = True Then ftemp.Delete()
        Dim fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.CreateNew)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim st As String
        ' Copying stops after the first line containing <OrgFirmInfo>, compared without regard to
        ' case, and that line itself is kept. If no line matches, the whole file is copied. The
        ' copy is left in place so that the later Append methods can add to it.
        Do While sr.Peek > -1
            st = sr.ReadLine()
            If InStr(st, "<OrgFirmInfo>", CompareMethod.Text) Then
                sw.WriteLine(st)
                Exit Do
            Else
                sw.WriteLine(st)
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub

    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)

        ' Append mode creates the working copy if it does not exist, and otherwise adds to its
        ' end.
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim st As String
        Dim chk As Boolean = 0
        Do While sr.Peek > -1
            st = sr.ReadLine()
            ' The stop lines themselves are not written. For example, when GlYear is "2014-15",
            ' Val("2014") is 2014, so reading also stops at <IncChargblSplRateOS>.
            If Trim(st) = "<Deductions>" Then Exit Do
            If (Trim(st) = "<IncChargblSplRateOS>") And Val(Mid(GlYear, 1, 4)) >= 2014 Then Exit Do
            ' chk latches once the first line containing StartStr has been written, so every later
            ' line up to a stop line is copied without testing. Lines before that first match jump
            ' to abc1 and are skipped.
            If chk = True Then
            Else
                If InStr(st, StartStr, CompareMethod.Text) = False Then
                    GoTo abc1
                End If
            End If
            sw.WriteLine(st)
            chk = True
abc1:
        Loop
        sr.Close()
        sw.Close()
    End Sub

#Region "Audit Details"
    Private Sub Fill92E()
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        Dim fs1 As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(fs1)
        Dim sr As New System.IO.StreamReader(fs)
        Dim rssf1 As New ADODB.Recordset
        ' Quotes in the code are doubled so the SQL literal stays intact. A static cursor
        ' makes RecordCount usable.
        rssf1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_92E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rssf1.RecordCount > 0 Then
            rssf1.MoveFirst()
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                sw.WriteLine("<AuditDetails92E>")
                ' txt1 is read by position as dd/mm/yyyy, so "15/09/2018" becomes "2018-09-15".
                sw.WriteLine("<DateOfAudit>" & Mid(rssf1.Fields("txt1").Value, 7, 4) & "-" & Mid(rssf1.Fields("txt1").Value, 4, 2) & "-" & Mid(rssf1.Fields("txt1").Value, 1, 2) & "</DateOfAudit>")
                sw.WriteLine("</AuditDetails92E>")
            End If
        End If
        rssf1.Close()
        sr.Close()
        sw.Close()
    End Sub
    Private Sub Fill_Bus_2019()
        Dim fs As System.IO.FileStream
        Dim rs As ADODB.Recordset
        Dim str As String
        Dim sw As System.IO.StreamWriter
        Dim PL_FS, PL_FS_Orig, PL_FS44AD, PL_FS44ADA As Double
        PL_FS_Orig = 0
        PL_FS = 0
        PL_FS44AD = 0
        PL_FS44ADA = 0
        fs = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        sw = New System.IO.StreamWriter(fs)
        str = ""
        rs = New ADODB.Recordset
        ' A client-side static cursor gives an exact RecordCount for both queries.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='F4S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Only the current F4S row is read, and fig_10 is negated. Appending "" turns a Null
            ' field into an empty string, so Val returns 0.
            PL_FS_Orig = Val(rs.Fields("fig_10").Value & "") * -1
            PL_FS44AD = Val(rs.Fields("fig_2").Value & "")
            PL_FS44ADA = Val(rs.Fields("grp").Value & "")
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND TYPE='VEHTN'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The txt5 values of all VEHTN rows are added to the negated fig_10. When there are no
        ' VEHTN rows, PL_FS_Orig is reset to 0 and the F4S amount is dropped.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While Not rs.EOF
                PL_FS_Orig = PL_FS_Orig + Val(rs.Fields("txt5").Value & "")
                rs.MoveNext()
            Loop
        Else
            PL_FS_Orig = 0
        End If
        rs.Close()
        ' For example, fig_10 -5000 becomes 5000, and VEHTN rows of 1200 and 800 raise it to 7000.
        ' With fig_2 at 3000 and grp at 0, PL_FS comes to 10000.
        PL_FS = PL_FS44AD + PL_FS_Orig + PL_FS44ADA
        str = "<PLUs44sChapXIIGOthrUs115B>" & PL_FS & "</PLUs44sChapXIIGOthrUs115B>"
        sw.WriteLine(str)
        ' Only the 44AD, 44ADA and 44AE items carry computed amounts. Every other element in this
        ' block is written as a fixed 0.
        str = "<ProfitLossInclRefrdSec>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44AD>" & PL_FS44AD & "</ProfitLossUs44AD>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44ADA>" & PL_FS44ADA & "</ProfitLossUs44ADA>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44AE>" & PL_FS_Orig & "</ProfitLossUs44AE>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44B>0</ProfitLossUs44B>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44BB>0</ProfitLossUs44BB>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44BBA>0</ProfitLossUs44BBA>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44BBB>0</ProfitLossUs44BBB>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44D>0</ProfitLossUs44D>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44DA>0</ProfitLossUs44DA>"
        sw.WriteLine(str)
        str = "<ProfitLossUs44DB>0</ProfitLossUs44DB>"
        sw.WriteLine(str)
        str = "<FirstSchITActOthr115B>0</FirstSchITActOthr115B>"
        sw.WriteLine(str)
        str = "</ProfitLossInclRefrdSec>"
        sw.WriteLine(str)
        str = "<PLUs44sChapXIIGUs115B>0</PLUs44sChapXIIGUs115B>"
        sw.WriteLine(str)
        str = "<TotalProfitFrmActCvrd>0</TotalProfitFrmActCvrd>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrd>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrdUndrRule7>0</ProfitFrmActCvrdUndrRule7>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrdUndrRule7A>0</ProfitFrmActCvrdUndrRule7A>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrdUndrRule7B1>0</ProfitFrmActCvrdUndrRule7B1>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrdUndrRule7B1A>0</ProfitFrmActCvrdUndrRule7B1A>"
        sw.WriteLine(str)
        str = "<ProfitFrmActCvrdUndrRule8>0</ProfitFrmActCvrdUndrRule8>"
        sw.WriteLine(str)
        str = "</ProfitFrmActCvrd>"
        sw.WriteLine(str)
        ' Closing the writer flushes the appended elements and also closes its file stream.
        sw.Close()
    End Sub
#End Region
End Class
