Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.IO
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub ProcessMaster_Ledger_TXT_New(ByVal rpath As String, ByVal maxID As Double)
        Dim Acc As String
        Dim Added As Byte, BFAdded As Byte
        Dim I As Integer
        Dim ParentIdx As Object
        Dim Acname As String, AcParent As String, AcGstin As String
        Dim mID As Double
        Dim IsProceed As Boolean = False
        Dim str As String
        str = rpath
        Dim FILE_NAME As String = str
        Dim TextLine2 As String = ""
        Dim objReader2 As IO.StreamReader
        Dim MaxRecords As Integer
        Dim chkfinfo As New System.IO.FileInfo(str)
        Dim ParentRec() As String
        ParentRec = New String() {}
        Acc = ""
        MaxRecords = 0
        ExecuteSQL("DELETE from MAACCT where code='" & GlCode & "'")

        Dim rdr As New JALRIVIATable
        rdr.OpenTable("SELECT isnull(max(M_id)+1,1) as MID FROM MAACCT WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)
        If rdr.Rows.Count > 0 Then
            mID = Val(rdr.Value(0, "MID") & "")
        End If

        PB2.Minimum = 0
        PB2.Maximum = 10000
        PB2.Step = 1
        PB2.Visible = True

        Dim gstin As String

        Dim fLen As System.IO.FileStream
        gstin = ""
        fLen = New System.IO.FileStream(str, IO.FileMode.Open)
        objReader2 = New StreamReader(fLen)
        Try
        AcParent = ""
        While objReader2.Peek > -1
            TextLine2 = objReader2.ReadLine
            If InStr(TextLine2, "<LEDGER NAME=", ) > 0 And Added = 0 Then
                Dim EndPos As Object
                Dim StartPos As Object
                StartPos = InStr(TextLine2, "=") + 2
                EndPos = InStr(TextLine2, "RESERVEDNAME") - 2
                If EndPos > 0 Then
                    Acname = Replace(Strings.Mid(TextLine2, StartPos, EndPos - StartPos), "&amp;", "&")
                Else
                    EndPos = InStr(StartPos, TextLine2, """")
                    If EndPos < StartPos Then EndPos = Len(TextLine2) + 1
                    Acname = Replace(Strings.Mid(TextLine2, StartPos, EndPos - StartPos), "&amp;", "&")
                End If
                Acname = Replace(Acname, "&apos;", "")
                Acname = Replace(Acname, "&#13;&#10;", "")
                Acname = Replace(Acname, "&#13;", "")
                Acname = Replace(Acname, "&#10;", "")
                Acname = Replace(Acname, vbLf, "")
                Acname = Replace(Acname, "|", "\")
                Added = 1
            End If


            If InStr(TextLine2, "<PARENT", ) > 0 And Added = 1 Then
                If InStr(TextLine2, "<PARENT/>", ) > 0 Then
                    AcParent = ""
                Else
                    Dim StartPos As Object
                    Dim EndPos As Object
                    StartPos = InStr(TextLine2, ">") + 1
                    EndPos = InStr(TextLine2, "</")
                    AcParent = Replace(Strings.Mid(TextLine2, StartPos, EndPos - StartPos), "&amp;", "&")
                    AcParent = Replace(AcParent, "&apos;", "")
                    AcParent = Replace(AcParent, "&#13;&#10;", "")
                    AcParent = Replace(AcParent, "&#13;", "")
                    AcParent = Replace(AcParent, "&#10;", "")
                    AcParent = Replace(AcParent, vbLf, "")
                End If
            End If

            If InStr(TextLine2, "<PARTYGSTIN>") > 0 And Added = 1 Then
                Dim StartPos As Object
                Dim EndPos As Object
                StartPos = InStr(TextLine2, ">") + 1
                EndPos = InStr(TextLine2, "</")
                gstin = Strings.Mid(TextLine2, StartPos, EndPos - StartPos)
            End If

            If InStr(TextLine2, "</LEDGER>") > 0 And Added = 1 Then
                BFAdded = 1
            End If
            If Added = 1 And BFAdded = 1 Then

                Dim rd As New JALRIVIATable
                Dim rdc As New JALRIVIATable
                If UCase(Trim(AcParent)) = "" Then
                    Acc = Acc & "(" & Val(mID) & ",'" & GlCode & "','" & Replace(Replace(Trim(Acname), "'", ""), "|", "\") & "',1,0," & Val(maxID) & ",'" & Replace(gstin, "'", "''") & "'),"
                Else
                    ParentIdx = Array.IndexOf(TAcc, Trim(AcParent))
                    If ParentIdx >= 0 Then
                        Acc = Acc & "(" & Val(mID) & ",'" & GlCode & "','" & Replace(Replace(Trim(Acname), "'", ""), "|", "\") & "',1,0," & Val(TAccPos(ParentIdx)) & ",'" & Replace(gstin, "'", "''") & "'),"
                    Else
                        Acc = Acc & "(" & Val(mID) & ",'" & GlCode & "','" & Replace(Replace(Trim(Acname), "'", ""), "|", "\") & "',1,0," & Val(maxID) & ",'" & Replace(gstin, "'", "''") & "'),"
                    End If
                    rdc.Clear()
                End If
                MaxRecords = MaxRecords + 1
                If MaxRecords >= 500 Then
                    Acc = Strings.Mid(Acc, 1, Len(Acc) - 1)
                    ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount,pos,GSTIN) values " & Acc & "")
                    Acc = ""
                    MaxRecords = 0
                End If

                mID = mID + 1


                Acname = ""
                AcParent = ""
                gstin = ""
                Added = 0
                BFAdded = 0
                I = I + 1
            End If


            If I >= PB2.Maximum Then I = 1
            PB2.Value = I
            PB2.Refresh()
            PB2.Visible = True
            System.Windows.Forms.Application.DoEvents()

        End While

        If Acc <> "" Then
            Acc = Strings.Mid(Acc, 1, Len(Acc) - 1)
            ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount,pos,GSTIN) values " & Acc & "")
            Acc = ""
        End If

        PB2.Value = PB2.Maximum
        PB2.Refresh()
        Finally
            objReader2.Close() 'close streamreader object
            fLen.Close()
        End Try
        Exit Sub
    End Sub



    Public Sub Update_ClosingBalance()
        Dim TNam As String
        Dim DBF_DR_Amt As Double
        CmdCloseBalance.Refresh()
        CmdCloseBalance.Text = "Balances Updating..."
        System.Windows.Forms.Application.DoEvents()
        CmdCloseBalance.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Dim table As New JALRIVIATable
        ExecuteSQL("UPDATE trvchr_" & GlCode & "  SET VTypeMstr = t.V_Mstr " & _
                   " FROM  trvchr_" & GlCode & "  c INNER JOIN VoucherTypeLink t ON c.V_Type  = t.V_Tran  AND c.code=t.code  WHERE c.code ='" & GlCode & "'" & _
                   " and t.code='" & GlCode & "'", CnnSQL)
        Dim j As New JALRIVIATable
        Dim VNO As String
        VNO = ""
        j.OpenTable("Select distinct Vno From Trvchr_" & GlCode & " Where Code='" & GlCode & "' and (VtypeMstr='Job Work In Order' or VtypeMstr='Job Work Out Order' " _
                    & " or VtypeMstr='Delivery Note' or VtypeMstr='Material In' or VtypeMstr='Material Out' " _
                    & " or VtypeMstr='Memorandum' " _
                    & " or VtypeMstr='Purchase Order' " _
                    & " or VtypeMstr='Rejections In' or VtypeMstr='Rejections Out' " _
                    & " or VtypeMstr='Receipt Note' " _
                    & " or VtypeMstr='Sales Order' " _
                    & " OR  VTypeMstr ='Delivery Challan' " _
                    & " OR  VTypeMstr ='PO' " _
                    & " OR  VTypeMstr ='SO')", CnnSQL)

        If j.Rows.Count > 0 Then
            Dim I As Integer
            For I = 0 To j.Rows.Count - 1
                VNO = VNO & j.Rows(I).Item("Vno").ToString & ","
            Next
            VNO = VNO & "0"
            ExecuteSQL("Delete From Trvchr_" & GlCode & " Where Code='" & GlCode & "' and Vno in ( " & VNO & ")", CnnSQL)
        End If
        Dim t1 As New JALRIVIATable

        t1.OpenTable("SELECT distinct Code,Name FROM trvchr_" & GlCode & " WHERE code ='" & GlCode & "' " & _
                   " AND name <>'' AND name NOT IN (SELECT name FROM maacct_" & _
                          GlCode & " WHERE code ='" & GlCode & "')", CnnSQL)
        Dim t As New JALRIVIATable
        Dim VBS_Slno As Double
        If t1.Rows.Count > 0 Then
            t.OpenTable("Select isnull(Max(M_ID),0)+1 as [MaxID] from Maacct_" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
            If t.Rows.Count > 0 Then
                VBS_Slno = Val(t.Rows(0).Item("MaxID").ToString & "")
            End If
            Dim I As Integer
            For I = 0 To t1.Rows.Count - 1
                ExecuteSQL("Insert Into Maacct_" & GlCode & " (M_ID,Code,Name,Amount) " & _
                            "VALUES (" & VBS_Slno & ",'" & GlCode & "','" & Replace(t1.Rows(I).Item("Name").ToString, "'", "''") & "',0)", CnnSQL)
                VBS_Slno = VBS_Slno + 1
            Next
        End If
        ExecuteSQL("UPDATE Trvchr_" & GlCode & " SET accountid = maacct_" & GlCode & ".M_ID" & _
                     " FROM Trvchr_" & GlCode & " INNER JOIN Maacct_" & GlCode & " on Trvchr_" & GlCode & ".Name = Maacct_" & GlCode & ".Name " & _
                     " AND trvchr_" & GlCode & ".code =maacct_" & GlCode & ".code" & _
                     " Where Trvchr_" & GlCode & ".Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("UPDATE Trvchr_" & GlCode & " SET POS = maacct_" & GlCode & ".pos" & _
                     " FROM Trvchr_" & GlCode & " INNER JOIN Maacct_" & GlCode & " on Trvchr_" & GlCode & ".accountid = Maacct_" & GlCode & ".M_id " & _
                     " AND trvchr_" & GlCode & ".code =maacct_" & GlCode & ".code" & _
                     " Where Trvchr_" & GlCode & ".Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("UPDATE CentPlantSaleData SET VTypeMstr = Trvchr_" & GlCode & ".VTypeMstr" & _
             " FROM CentPlantSaleData INNER JOIN Trvchr_" & GlCode & " on CentPlantSaleData.Vno = Trvchr_" & GlCode & ".Vno " & _
             " AND CentPlantSaleData.code =Trvchr_" & GlCode & ".code" & _
             " Where CentPlantSaleData.Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("UPDATE CentPlantPurData SET VTypeMstr = Trvchr_" & GlCode & ".VTypeMstr" & _
            " FROM CentPlantPurData INNER JOIN Trvchr_" & GlCode & " on CentPlantPurData.Vno = Trvchr_" & GlCode & ".Vno " & _
            " AND CentPlantPurData.code =Trvchr_" & GlCode & ".code" & _
            " Where CentPlantPurData.Code='" & GlCode & "'", CnnSQL)
        Dim mx As Integer

        table.OpenTable("Select isnull(max(M_Id),1) as MX from Maacct_" & GlCode & " Where  code='" & GlCode & "'", CnnSQL)

        If (Val(table.Rows(0).Item("MX"))) > 0 Then
            Dim I As Integer
            mx = Val(table.Rows(0).Item("MX"))
            For I = 1 To mx Step 1000

                If I = 1 And Val(table.Rows(0).Item("MX")) < 1000 Then
                    CmdCloseBalance.Text = "Updating (" & Val(table.Rows(0).Item("MX")) & "/" & Val(table.Rows(0).Item("MX")) & ")"
                    CmdCloseBalance.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                ElseIf (I + 1000 < Val(table.Rows(0).Item("MX"))) Then
                    CmdCloseBalance.Text = "Updating(" & I + 1000 & "/" & Val(table.Rows(0).Item("MX")) & ")"
                    CmdCloseBalance.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                Else
                    CmdCloseBalance.Text = "Updating(" & Val(table.Rows(0).Item("MX")) & "/" & Val(table.Rows(0).Item("MX")) & ")"
                    CmdCloseBalance.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End If

                ExecuteSQL("UPDATE maacct_" & GlCode & " SET Amount1 = (SELECT Amount+(" & _
                            "SELECT isnull(sum(amount),0) as TotDr FROM  Trvchr_" & GlCode & " WHERE Type=1 and code =MA.code " & _
                            " AND (AccountID) =MA.M_ID  )) FROM maacct_" & GlCode & " MA WHERE code ='" & GlCode & "' " & _
                           " and (M_id>=" & I & " and M_id<=" & I + 1000 & ")  ", CnnSQL)

            Next
        End If
        ExecuteSQL("UPDATE Maacct_" & GlCode & " SET PosType = t.Type" & _
                     " FROM  Maacct_" & GlCode & " c INNER JOIN maacct22 t ON c.Pos = t.pos AND c.code=t.code " & _
                     " WHERE c.code ='" & GlCode & "'", CnnSQL)
        CmdCloseBalance.Text = "Update Completed..."
        LblWorkProc.Text = "Update Closing Balances Completed"
        LblWorkProc.Refresh()
        System.Windows.Forms.Application.DoEvents()
        CmdCloseBalance.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
