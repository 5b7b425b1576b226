' Lets the user pick an output path and then writes the income-tax return file for the current
' client code from the Jet database MDATempN.mdb. Browse proposes a default name from
' Settings.ini, the client code and the PAN and assessment year in ret_1. Generate reads the typed
' path, opens the shared connection con through LoadData, writes JSON from AY 2021 and XML before
' it, records the file name, and hands the path to Form2. The NoBooks routines rework an already
' written file through a "_Dup" copy and need con to be open.
Imports ZALVERIX_5.clsIniFile
Imports System
Imports System.IO
Imports System.Data

Partial Public Class frmZALVERIX5
    Dim ClientPath As String ' define path name of Current Client
    Dim MainFlag As Integer
    Dim ds As New DataSet("ZALVERIX5") 'Dataset declaration
    Dim FormZALVERIX5 As New DataTable 'Creating DataTable object here
    Dim FormZALVERIX5_ROW As DataRow ' DataRow for Type 1 form
    ''' <summary>
    ''' Shared stream field that each NoBooks routine reassigns to the source file; closing the
    ''' reader wrapped around it also closes it.
    ''' </summary>
    Dim fs As FileStream
    Dim OI14A As Boolean = False
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Function GetPanNo() As String
        Dim RelativePath As String
        Dim SQLPan1 As New ADODB.Recordset
        Dim ConnPan As ADODB.Connection
        ConnPan = New ADODB.Connection
        ' Uses its own connection rather than con, so it works from Browse while con is closed.
        ConnPan.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        ConnPan.Open()

        SQLPan1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        SQLPan1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", ConnPan, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If SQLPan1.RecordCount > 0 Then
            ' With no ret_1 row the name falls back to ZALVERIX5.xml and GLPAN keeps its previous
            ' value.
            RelativePath = Trim(SQLPan1.Fields("pan").Value & "") & "_ZALVERIX5." & IIf(Val(Mid(SQLPan1.Fields("assyr").Value & "", 1, 4)) >= 2021, "json", "xml")
            GLPAN = Trim(SQLPan1.Fields("pan").Value & "")
        Else
            RelativePath = "ZALVERIX5.xml"
        End If
        SQLPan1.Close()
        ConnPan.Close()

        Return RelativePath
    End Function

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        SFD.Filter = "Xml Files(*.xml)|*.xml|Json Files(*.json)|*.json"
        SFD.DefaultExt = ".Xml"
        Dim xmlfile As New clsIniFile
        xmlfile.INIFileName = Application.StartupPath & "\Settings.ini"
        Dim InipathXml As String = ""
        InipathXml = xmlfile.GetValue("DBTYPE", "XML")
        xmlfile = Nothing
        If InipathXml <> "" Then
            ' Mid from position Len - 6 keeps the last seven characters of the code, for example
            ' "AB0001234" gives folder "0001234". The code must be at least seven characters long,
            ' or the start position is not positive.
            InipathXml = InipathXml & "\" & Mid(Glcode, Len(Glcode) - 6)
            Dim dir As New IO.DirectoryInfo(InipathXml)
            If dir.Exists = False Then
                dir.Create()
            End If
            InipathXml += "\"
        End If
        ' The folder part is empty when Settings.ini has no XML entry, so the dialog then proposes
        ' only the bare file name.
        SFD.FileName = InipathXml & GetPanNo()
        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub NoBooks_2019_Prof()
        Dim BusTotInc As Double = 0
        Dim No1, No2 As Double
        Dim finaldata As String
        Dim rs As New ADODB.Recordset

        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Row slno 1163 holds the total business income that the two receipt modes are split from.
        ' It stays 0 when the row is missing.
        rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and slno = 1163", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            BusTotInc = Val(rs.Fields("figure").Value & "")
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2019'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
        Else
            No1 = Val(rs.Fields("txt1").Value & "")
            No2 = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        ' The other-mode figure is the remainder of the total. For example, a total of 500000 with
        ' 300000 by account payee or bank mode gives 200000 for other modes.
        No2 = BusTotInc - No1

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs3 As FileStream
        ' Append mode adds to any existing "_Dup" file, so that file is expected not to exist
        ' before this call.
        fs3 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim write_op As StreamWriter
        write_op = New StreamWriter(fs3)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        ' Copies every line to the "_Dup" file. Inside a NoBooksOfAccPL block, it inserts the two
        ' mode elements right after the first line containing GrossReceiptPrf. InStr with
        ' CompareMethod.Text matches without regard to case, and any nonzero position counts as
        ' found.
        Do While sr.Peek() > -1
            finaldata = sr.ReadLine
            If InStr(finaldata, "<NoBooksOfAccPL>", CompareMethod.Text) Then
                ' If no GrossReceiptPrf line follows, this inner loop copies the rest of the file
                ' and ends when ReadLine returns Nothing.
                Do While finaldata IsNot Nothing
                    If InStr(finaldata, "<GrossReceiptPrf>", CompareMethod.Text) Then
                        write_op.WriteLine(finaldata)
                        write_op.WriteLine("<GrsRcptAccPayeeOrBankModePrf>" & No1 & "</GrsRcptAccPayeeOrBankModePrf>")
                        write_op.WriteLine("<GrsRcptOtherModePrf>" & No2 & "</GrsRcptOtherModePrf>")
                        Exit Do
                    Else
                        write_op.WriteLine(finaldata)
                    End If
                    finaldata = sr.ReadLine

                Loop
            Else
                write_op.WriteLine(finaldata)
            End If
        Loop

        'Close the files
        sr.Close()
        write_op.Close()

        Dim fs1 As FileInfo
        fs1 = New FileInfo(ClientPath & "_Dup")
        Dim fi As FileInfo
        ' Overwrites the original with the rewritten copy and then removes the temporary file, so
        ' the change lands under the same path.
        fi = fs1.CopyTo(ClientPath, True)
        fs1.Delete()
    End Sub

    ''' <summary>
    ''' Same rewrite as NoBooks_2019_Prof, but it reads the total from row PL_5 slno 269, looks for
    ''' the efile type NO_2018, and uses the tag names without the Prf suffix.
    ''' </summary>
    Private Sub NoBooks_2018()
        Dim BusTotInc As Double = 0
        Dim No1, No2 As Double
        Dim finaldata As String
        Dim rs As New ADODB.Recordset

        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'PL_5' and slno = 269", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            BusTotInc = Val(rs.Fields("figure").Value & "")
        End If
        rs.Close()
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NO_2018'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
        Else
            No1 = Val(rs.Fields("txt1").Value & "")
            No2 = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        ' The other-mode figure is again the total minus the account payee or bank amount.
        No2 = BusTotInc - No1

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs3 As FileStream
        fs3 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim write_op As StreamWriter
        write_op = New StreamWriter(fs3)
        Dim sr As StreamReader
        sr = New StreamReader(fs)
        Do While sr.Peek() > -1
            finaldata = sr.ReadLine
            If InStr(finaldata, "<NoBooksOfAccPL>", CompareMethod.Text) Then
                Do While finaldata IsNot Nothing
                    ' Matching "<GrossReceipt>" with its closing bracket keeps this from matching
                    ' "<GrossReceiptPrf>" lines.
                    If InStr(finaldata, "<GrossReceipt>", CompareMethod.Text) Then
                        write_op.WriteLine(finaldata)
                        write_op.WriteLine("<GrsRcptAccPayeeOrBankMode>" & No1 & "</GrsRcptAccPayeeOrBankMode>")
                        write_op.WriteLine("<GrsRcptOtherMode>" & No2 & "</GrsRcptOtherMode>")
                        Exit Do
                    Else
                        write_op.WriteLine(finaldata)
                    End If
                    finaldata = sr.ReadLine

                Loop
            Else
                write_op.WriteLine(finaldata)
            End If
        Loop

        'Close the files
        sr.Close()
        write_op.Close()

        Dim fs1 As FileInfo
        fs1 = New FileInfo(ClientPath & "_Dup")
        Dim fi As FileInfo
        fi = fs1.CopyTo(ClientPath, True)
        fs1.Delete()
    End Sub


    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", vbInformation, "XML Generator")
            txtXML.Focus()
            Exit Sub
        End If
        ' The text box is authoritative, so a path typed by hand replaces whatever Browse chose.
        ' The global paths and code are reloaded before LoadData uses them.
        ClientPath = Trim(txtXML.Text) : GetDatabasePath() : GetGlDrive() : GetGlCode()
        Me.Cursor = Cursors.WaitCursor
        LoadData()
        ' The written path and form label are left in the shared TempFile and TempZALVERIX values
        ' for Form2. This form is hidden, not closed.
        TempFile = ClientPath
        TempZALVERIX = "ZALVERIX-5"
        Me.Hide()
        Form2.Show()


    End Sub


    ''' <summary>
    ''' Opens con, reads the assessment year, builds the XML (JSON from AY 2021-22), records the file name and reads the
    ''' filing password. con is closed at the end.
    ''' </summary>
    Private Sub LoadData()
        Dim ConnPayment As String

        ConnPayment = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        con.ConnectionString = ConnPayment
        con.Open()

        Dim RsPayment As New ADODB.Recordset


        RsPayment.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsPayment.Open("select ASSYR from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsPayment.RecordCount > 0 Then
            ' With no ret_1 row, GlYear keeps whatever value it already held, and that value then
            ' chooses the format below.
            GlYear = RsPayment.Fields("ASSYR").Value
        End If
        RsPayment.Close()
        ' Example: "2021-22" gives Val("2021") = 2021, so CreateForm5JSON runs, while "2020-21"
        ' goes to CreateForm2Xml.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then CreateForm5JSON() Else CreateForm2Xml()
        ' Deleting before inserting keeps a single table1 row per client code, holding the latest
        ' file name.
        con.Execute("delete from Table1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'")
        con.Execute("insert into table1 (code,filename) values ('" & Replace(Trim(Glcode), "'", "''") & "','" & Replace(txtXML.Text, "'", "''") & "')")


        RsPayment.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The closed recordset is reopened for the password. TempPass is left unchanged when there
        ' is no USER row.
        RsPayment.Open("select pass from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'USER'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsPayment.RecordCount > 0 Then
            TempPass = RsPayment.Fields("pass").Value
        End If
        RsPayment.Close()
        con.Close()


    End Sub

End Class
