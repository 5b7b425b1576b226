' Writes the bank-account section of an XML return file and provides a keyed hash helper.
' GenBank_2015 reads rows for the current Glcode through the shared connection con and appends XML
' lines to the file named ClientPath plus "_Dup". Glcode, GlYear and ClientPath in mdMain and an
' open con must therefore be ready first. edfunGeneral_1 appends to the same file, so the order of
' calls decides where each block lands. Base64_HMACSHA256 hashes text with HMAC-SHA256 and hands
' the bytes to EncodeBase64 for Base64 text.
Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows marked descr YES are written first, then rows marked NO. L1 records whether the opening
    ''' BankAccountDtls tag has been written, so that tag appears once before the first row of
    ''' either set and is closed only when at least one row exists. i counts the rows of both sets
    ''' together.
    ''' </summary>
    Private Sub GenBank_2015()
        Dim rs As ADODB.Recordset
        Dim TempQuery As String
        Dim fs As IO.FileStream
        Dim SW As IO.StreamWriter
        Dim TempCh As String
        Dim i, j As Integer
        Dim L1 As Boolean

        i = 0
        L1 = False

        ' Append mode keeps whatever earlier steps already wrote to the _Dup file.
        fs = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW = New IO.StreamWriter(fs)
        TempCh = ""
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code fits inside the SQL string literal.
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                If L1 = False Then
                    TempCh = "<ZALVERIXForm:BankAccountDtls>"
                    SW.WriteLine(TempCh)
                    ' The year is Val of the first four characters of GlYear, e.g. "2017-18" gives
                    ' 2017, so this flag is written only for that year.
                    If Val(Mid(GlYear, 1, 4)) = 2017 Then
                        SW.WriteLine("<ZALVERIXForm:BankDtlsFlag>Y</ZALVERIXForm:BankDtlsFlag>")
                    End If
                End If
                L1 = True
                ' YES rows are primary bank details before 2019, and from 2019 they become
                ' additional details marked UseForRefund true. For GlYear "2018-19" the year is
                ' 2018, so PriBankDetails is used and the 2019 and 2017 branches below are
                ' skipped.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    TempCh = "<ZALVERIXForm:PriBankDetails>"
                Else
                    TempCh = "<ZALVERIXForm:AddtnlBankDetails>"
                End If
                SW.WriteLine(TempCh)
                ' Appending "" turns a DBNull field into an empty string, and Escape replaces XML
                ' special characters such as & and < with entities.
                TempCh = "<ZALVERIXForm:IFSCCode>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_1").Value & "") & "</ZALVERIXForm:IFSCCode>"
                SW.WriteLine(TempCh)
                TempCh = "<ZALVERIXForm:BankName>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_2").Value & "") & "</ZALVERIXForm:BankName>"
                SW.WriteLine(TempCh)
                TempCh = "<ZALVERIXForm:BankAccountNo>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_3").Value & "") & "</ZALVERIXForm:BankAccountNo>"
                SW.WriteLine(TempCh)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    TempCh = "<ZALVERIXForm:UseForRefund>true</ZALVERIXForm:UseForRefund>"
                    SW.WriteLine(TempCh)
                End If
                ' Cash deposited is written only for 2017 and only when Fig_5 parses to a positive
                ' number; an empty field gives Val 0 and is skipped.
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(rs.Fields("Fig_5").Value & "") > 0 Then
                    TempCh = "<ZALVERIXForm:CashDeposited>" & Val(rs.Fields("Fig_5").Value & "") & "</ZALVERIXForm:CashDeposited>"
                    SW.WriteLine(TempCh)
                End If
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    ' Exactly "Savings" maps to SAV; any other value, including an empty one, maps
                    ' to CUR.
                    TempCh = "<ZALVERIXForm:BankAccountType>" & IIf(rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</ZALVERIXForm:BankAccountType>"
                    SW.WriteLine(TempCh)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    TempCh = "</ZALVERIXForm:PriBankDetails>"
                Else
                    TempCh = "</ZALVERIXForm:AddtnlBankDetails>"
                End If
                SW.WriteLine(TempCh)

                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' The same recordset object is reopened after Close, this time for the NO rows.
        rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                If L1 = False Then
                    TempCh = "<ZALVERIXForm:BankAccountDtls>"
                    SW.WriteLine(TempCh)
                    If Val(Mid(GlYear, 1, 4)) = 2017 Then
                        SW.WriteLine("<ZALVERIXForm:BankDtlsFlag>Y</ZALVERIXForm:BankDtlsFlag>")
                    End If
                End If
                L1 = True
                ' NO rows are always written as additional details, whatever the year.
                TempCh = "<ZALVERIXForm:AddtnlBankDetails>"
                SW.WriteLine(TempCh)
                TempCh = "<ZALVERIXForm:IFSCCode>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_1").Value & "") & "</ZALVERIXForm:IFSCCode>"
                SW.WriteLine(TempCh)
                TempCh = "<ZALVERIXForm:BankName>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_2").Value & "") & "</ZALVERIXForm:BankName>"
                SW.WriteLine(TempCh)
                TempCh = "<ZALVERIXForm:BankAccountNo>" & System.Security.SecurityElement.Escape(rs.Fields("Fig_3").Value & "") & "</ZALVERIXForm:BankAccountNo>"
                SW.WriteLine(TempCh)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 these accounts are marked as not used for refunds.
                    TempCh = "<ZALVERIXForm:UseForRefund>false</ZALVERIXForm:UseForRefund>"
                    SW.WriteLine(TempCh)
                End If
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(rs.Fields("Fig_5").Value & "") > 0 Then
                    TempCh = "<ZALVERIXForm:CashDeposited>" & Val(rs.Fields("Fig_5").Value & "") & "</ZALVERIXForm:CashDeposited>"
                    SW.WriteLine(TempCh)
                End If
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    TempCh = "<ZALVERIXForm:BankAccountType>" & IIf(rs.Fields("Fig_4").Value & "" = "Savings", "SAV", "CUR") & "</ZALVERIXForm:BankAccountType>"
                    SW.WriteLine(TempCh)
                End If
                TempCh = "</ZALVERIXForm:AddtnlBankDetails>"
                SW.WriteLine(TempCh)
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        If L1 = True Then
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                ' Before 2017 the total of YES and NO rows is also written, e.g. two YES rows and
                ' one NO row give 3.
                TempCh = "<ZALVERIXForm:BankAccounts>" & i & "</ZALVERIXForm:BankAccounts>"
                SW.WriteLine(TempCh)
            End If
            TempCh = "</ZALVERIXForm:BankAccountDtls>"
            SW.WriteLine(TempCh)
        End If


        ' Closing the writer flushes the buffered lines and closes the underlying FileStream.
        SW.Close()

    End Sub

    ''' <summary>
    ''' Copies only the first line of ClientPath that contains FindStr, compared case-insensitively,
    ''' into the _Dup file and then stops; if no line matches, nothing is written.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String)
        Dim FS1 As IO.FileStream
        Dim SW1 As IO.StreamWriter
        Dim SR1 As IO.StreamReader
        Dim TempCh As String
        Dim i As Integer
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        FS1 = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW1 = New IO.StreamWriter(FS1)
        SR1 = New IO.StreamReader(fs)
        Do While SR1.Peek > -1
            TempCh = SR1.ReadLine
            If InStr(TempCh, FindStr, CompareMethod.Text) <> 0 Then
                SW1.WriteLine(TempCh)
                Exit Do
            End If
        Loop
        SR1.Close()
        SW1.Close()
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' The text is hashed once with the key, then the result is hashed again iteration more times
    ''' with the same key. So iteration 2 gives three HMAC passes, and 0 or less gives one. Both
    ''' strings are encoded as UTF-8, and the 32-byte digest becomes a 44-character Base64 string.
    ''' </summary>
    Public Function Base64_HMACSHA256(ByVal iteration As Integer, ByVal sTextToHash As String, ByVal sSharedSecretKey As String) As Object

        Dim utf8 As Object

        Dim baText2BeHashed() As Byte
        Dim baSharedSecretKey() As Byte
        Dim baEncrypted() As Byte

        Dim hasher As Object
        Dim i As Integer

        ' The .NET encoding and HMAC classes are created late-bound through COM, so their methods
        ' are resolved at run time.
        utf8 = CreateObject("System.Text.UTF8Encoding")

        hasher = CreateObject("System.Security.Cryptography.HMACSHA256")

        baText2BeHashed = utf8.Getbytes(sTextToHash)
        baSharedSecretKey = utf8.Getbytes(sSharedSecretKey)

        hasher.Key = baSharedSecretKey
        baEncrypted = hasher.ComputeHash(baText2BeHashed)

        For i = 1 To iteration
            baEncrypted = hasher.ComputeHash((baEncrypted))
        Next

        Base64_HMACSHA256 = EncodeBase64(baEncrypted)

        utf8 = Nothing
        hasher = Nothing

        Return Base64_HMACSHA256

    End Function

    Private Function EncodeBase64(ByRef arrData() As Byte) As String
        Dim objXML As Object
        Dim objNode As Object

        ' An MSXML element typed bin.base64 converts the byte array assigned to it into Base64
        ' text, which is read back through its Text property.
        objXML = CreateObject("MSXML2.DOMDocument")
        objNode = objXML.createElement("b64")
        objNode.DataType = "bin.base64"
        objNode.nodeTypedValue = arrData
        EncodeBase64 = objNode.Text
        objNode = Nothing
        objXML = Nothing

    End Function

End Class
