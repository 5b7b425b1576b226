' Builds two JSON sections by passing text fragments to WriteJSON: FillOIJSON reads the OI_4 rows
' and FillBSJSON the BS_4 rows of ret_taxauditnew for the current Glcode, in pslno order. Each row
' gives a key (J_Field), a value kind (J_val_Text: V numeric, T quoted text, anything else no
' value), a bracket fragment (J_Brac) and a trailing separator (J_comma). Nesting and commas
' therefore come mostly from the stored rows, not the code. Neither method writes anything when
' its query finds no rows.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

#Region "JSON-Code"

    Private Sub FillOIJSON()
        Dim pcnsltfgures As String, OIFigures As New ADODB.Recordset
        OIFigures.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code stays inside the SQL literal. The
        ' client-side cursor lets RecordCount be read before the loop.
        OIFigures.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If OIFigures.RecordCount > 0 Then
            OIFigures.MoveFirst()
            WriteJSON("""PARTA_OI"":")
            WriteJSON("{")
            Do While OIFigures.EOF = False
                ' These two keys open a nested object before their own pair is written. The loop
                ' writes no matching close, so that brace must come from a later row's J_Brac or
                ' J_comma text.
                If OIFigures.Fields("J_Field").Value.ToString = "TaxDutyCesAmt" Then
                    WriteJSON("""AmtUs43B"":")
                    WriteJSON("{")
                ElseIf OIFigures.Fields("J_Field").Value.ToString = "UnionExciseDuty" Then
                    WriteJSON("""ExciseCustomsVAT"":")
                    WriteJSON("{")
                End If
                If OIFigures.Fields("J_Field").Value.ToString <> "" Then
                    ' For V rows, Val turns the figure into a number before it goes back into the
                    ' string: "12.50" becomes 12.5, and an empty figure becomes 0.
                    pcnsltfgures = IIf((OIFigures.Fields("J_val_Text").Value.ToString = "V"), Val(OIFigures.Fields("figure").Value.ToString), OIFigures.Fields("figure").Value.ToString)
                    If OIFigures.Fields("J_val_Text").Value.ToString = "V" Or OIFigures.Fields("J_val_Text").Value.ToString = "T" Then
                        ' Backslashes are doubled first, then quotes escaped, so a figure a"b is
                        ' written as a\"b.
                        WriteJSON("""" & OIFigures.Fields("J_Field").Value.ToString & """:" & OIFigures.Fields("J_Brac").Value.ToString & IIf((OIFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & Replace(Replace(pcnsltfgures, "\", "\\"), """", "\""") & "" & IIf((OIFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & OIFigures.Fields("J_comma").Value.ToString & "")
                    Else
                        ' Rows of any other kind write only the key plus their bracket and
                        ' separator text, which opens or closes structure.
                        WriteJSON("""" & OIFigures.Fields("J_Field").Value.ToString & """:" & OIFigures.Fields("J_Brac").Value.ToString & OIFigures.Fields("J_comma").Value.ToString)
                    End If
                End If
                ' When the first four characters of GlYear give 2024 or later and the figure is
                ' positive, the same value is also written under DeemedProfUs33AB, straight after
                ' the row's own pair.
                If OIFigures.Fields("J_Field").Value.ToString = "DeemedProfUs33ABs" And Val(Mid(GlYear, 1, 4)) >= 2024 And Val(OIFigures.Fields("figure").Value.ToString) > 0 Then
                    If OIFigures.Fields("J_Field").Value.ToString <> "" Then
                        pcnsltfgures = IIf((OIFigures.Fields("J_val_Text").Value.ToString = "V"), Val(OIFigures.Fields("figure").Value.ToString), OIFigures.Fields("figure").Value.ToString)
                        If OIFigures.Fields("J_val_Text").Value.ToString = "V" Or OIFigures.Fields("J_val_Text").Value.ToString = "T" Then
                            WriteJSON("""DeemedProfUs33AB"":" & OIFigures.Fields("J_Brac").Value.ToString & IIf((OIFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & pcnsltfgures & "" & IIf((OIFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & OIFigures.Fields("J_comma").Value.ToString & "")
                        Else
                            WriteJSON("""DeemedProfUs33AB"":" & OIFigures.Fields("J_Brac").Value.ToString & OIFigures.Fields("J_comma").Value.ToString)
                        End If
                    End If
                End If
                OIFigures.MoveNext()
            Loop
            ' The flag has no comma of its own, so it relies on the last row's J_comma for the
            ' separator before it.
            WriteJSON("""ScheduleTPSAFlg"":""N""")
            ' The trailing comma leaves room for the next section in the enclosing object.
            WriteJSON("},")
        End If
        OIFigures.Close()
        OIFigures = Nothing
    End Sub

    Private Sub FillBSJSON()
        Dim pcnsltfgures As String, BSFigures As New ADODB.Recordset
        BSFigures.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        BSFigures.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'BS_4' order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If BSFigures.RecordCount > 0 Then
            BSFigures.MoveFirst()
            WriteJSON("""PARTA_BS"":")
            WriteJSON("{")
            ' FundSrc is opened before any row is read. FundApply and MiscAdjust open when their
            ' first-key rows appear.
            WriteJSON("""FundSrc"":")
            WriteJSON("{")
            Do While BSFigures.EOF = False
                ' The blank-key check comes first here, so a blank row can never open FundApply or
                ' MiscAdjust.
                If BSFigures.Fields("J_Field").Value.ToString <> "" Then
                    If BSFigures.Fields("J_Field").Value.ToString = "FixedAsset" Then
                        WriteJSON("""FundApply"":")
                        WriteJSON("{")
                    ElseIf BSFigures.Fields("J_Field").Value.ToString = "MiscExpndr" Then
                        WriteJSON("""MiscAdjust"":")
                        WriteJSON("{")
                    End If
                    pcnsltfgures = IIf((BSFigures.Fields("J_val_Text").Value.ToString = "V"), Val(BSFigures.Fields("figure").Value.ToString), BSFigures.Fields("figure").Value.ToString)
                    If BSFigures.Fields("J_val_Text").Value.ToString = "V" Or BSFigures.Fields("J_val_Text").Value.ToString = "T" Then
                        WriteJSON("""" & BSFigures.Fields("J_Field").Value.ToString & """:" & BSFigures.Fields("J_Brac").Value.ToString & IIf((BSFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & pcnsltfgures & "" & IIf((BSFigures.Fields("J_val_Text").Value.ToString = "T"), Chr(34), "") & BSFigures.Fields("J_comma").Value.ToString & "")
                    Else
                        WriteJSON("""" & BSFigures.Fields("J_Field").Value.ToString & """:" & BSFigures.Fields("J_Brac").Value.ToString & BSFigures.Fields("J_comma").Value.ToString)
                    End If
                End If
                BSFigures.MoveNext()
            Loop
            ' Only one brace is closed here; the closes of the nested objects must come from the
            ' rows' own text.
            WriteJSON("},")
        End If
        ' The recordset is closed whether or not any rows were found.
        BSFigures.Close()
        BSFigures = Nothing
    End Sub

#End Region

End Class
