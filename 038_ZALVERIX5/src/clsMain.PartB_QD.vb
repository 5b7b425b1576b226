' Copies the quantitative-detail rows stored in ret_dep1 for the current Glcode into the tables of
' the passed DataSet, building a parent PARTA_QD row and child rows linked by fixed ids. One ADODB
' recordset is reused for a series of queries: a guard query, then trading rows (QD_T), then
' manufacturing rows (QD_M, QD_F) split into raw-material and finished/by-product groups. Each
' Open is paired with a Close before the next Open. The method reads the shared Glcode, GlYear and
' con, and sets GLManu.
Imports System.Windows.Forms
Imports System.Data
Imports ADODB

Partial Public Class clsMain

    Sub PartB_QD_Details(ByRef das As DataSet)

        Dim daPartAQD As DataTable = New DataTable
        daPartAQD = das.Tables("PARTA_QD")
        Dim drPartAQD As DataRow
        Dim daTradConcern As DataTable = New DataTable
        daTradConcern = das.Tables("TradingConcern")
        Dim drTradConcern As DataRow
        Dim daQuantitDet As DataTable = New DataTable
        daQuantitDet = das.Tables("QuantitDet")
        Dim drQuantitDet As DataRow
        Dim daManfacConcern As DataTable = New DataTable
        daManfacConcern = das.Tables("ManfactrConcern")
        Dim drManfacConcern As DataRow
        Dim daRawMaterial As DataTable = New DataTable
        daRawMaterial = das.Tables("RawMaterial")
        Dim drRawMaterial As DataRow
        Dim daFinishBp As DataTable = New DataTable
        daFinishBp = das.Tables("FinishrByProd")
        Dim drFinishBp As DataRow

        Dim Tr52D As New ADODB.Recordset
        ' A client-side cursor makes RecordCount hold the true row count, which every If below
        ' relies on.
        Tr52D.CursorLocation = CursorLocationEnum.adUseClient

        ' Guard query: if the code has no QD row with a non-null grp, nothing is added to any
        ' table, not even the PARTA_QD parent.
        Tr52D.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_T' or d_type='QD_M' or d_type='QD_F') and (grp is not null)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Tr52D.RecordCount = 0 Then
            Tr52D.Close()
            Exit Sub
        End If
        Tr52D.MoveFirst()
        drPartAQD = daPartAQD.NewRow

        ' These literal ids are the keys that tie the tables together: children point to 435, the
        ' manufacturing children point to 437, and each QuantitDet row points to exactly one of
        ' 436, 438 or 439.
        drPartAQD("PARTA_QD_Id") = Val("435")

        drPartAQD("ZALVERIX5_Id") = Val("1")
        daPartAQD.Rows.Add(drPartAQD)
        Tr52D.Close()

        Tr52D.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='QD_T' and (grp is not null)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Tr52D.RecordCount > 0 Then

            ' One TradingConcern row is added only when at least one QD_T row exists. Each QD_T
            ' row then becomes a QuantitDet item under it.
            drTradConcern = daTradConcern.NewRow
            drTradConcern("TradingConcern_Id") = Val("436")
            drTradConcern("PARTA_QD_Id") = Val("435")
            daTradConcern.Rows.Add(drTradConcern)

            While Not Tr52D.EOF

                drQuantitDet = daQuantitDet.NewRow
                ' Appending "" turns a Null field into an empty string. Val of that gives 0, so
                ' missing figures become 0 and a missing descr becomes "". ItemName keeps at most
                ' the first 25 characters.
                drQuantitDet("ItemName") = Mid(Trim(Tr52D!descr & ""), 1, 25)
                drQuantitDet("UnitOfMeasure") = Val(Tr52D!grp & "")
                drQuantitDet("OpeningStock") = Val(Tr52D!fig_1 & "")
                drQuantitDet("PurchaseQty") = Val(Tr52D!fig_2 & "")
                drQuantitDet("SaleQty") = Val(Tr52D!fig_3 & "")
                drQuantitDet("ClgStock") = Val(Tr52D!fig_4 & "")
                drQuantitDet("AnyShortExces") = Val(Tr52D!fig_5 & "")
                drQuantitDet("TradingConcern_Id") = Val("436")
                daQuantitDet.Rows.Add(drQuantitDet)
                Tr52D.MoveNext()
            End While
        End If
        Tr52D.Close()

        ' This query has no grp filter, so a QD_M or QD_F row with a null grp still creates the
        ' ManfactrConcern parent.
        Tr52D.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M' or d_type='QD_F')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Tr52D.RecordCount > 0 Then

            drManfacConcern = daManfacConcern.NewRow
            drManfacConcern("ManfactrConcern_Id") = Val("437")
            drManfacConcern("PARTA_QD_Id") = Val("435")
            daManfacConcern.Rows.Add(drManfacConcern)
            ' GLManu is only ever set to True here and is never cleared in this method.
            GLManu = True
        End If
        Tr52D.Close()

        ' The year is the first four characters of GlYear. For example, "2017-18" gives
        ' Val("2017") = 2017, which is below 2018, so the raw-material section runs. For "2018-19"
        ' the section is skipped and no QD_M items are written.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            Tr52D.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Tr52D.RecordCount > 0 Then

                drRawMaterial = daRawMaterial.NewRow
                drRawMaterial("RawMaterial_Id") = Val("438")
                drRawMaterial("ManfactrConcern_Id") = Val("437")
                daRawMaterial.Rows.Add(drRawMaterial)
                While Not Tr52D.EOF

                    drQuantitDet = daQuantitDet.NewRow
                    drQuantitDet("ItemName") = Mid(Trim(Tr52D!descr & ""), 1, 25)
                    drQuantitDet("UnitOfMeasure") = Val(Tr52D!grp & "")
                    drQuantitDet("OpeningStock") = Val(Tr52D!fig_1 & "")
                    drQuantitDet("PurchaseQty") = Val(Tr52D!fig_2 & "")
                    drQuantitDet("SaleQty") = Val(Tr52D!fig_3 & "")
                    drQuantitDet("ClgStock") = Val(Tr52D!fig_4 & "")
                    ' PrevYrConsum is read from the name column through Val, so any non-numeric
                    ' text becomes 0.
                    drQuantitDet("PrevYrConsum") = Val(Tr52D!name & "")
                    drQuantitDet("yldFinisProd") = Val(Tr52D!fig_6 & "")
                    drQuantitDet("PercentYld") = Val(Tr52D!fig_7 & "")
                    drQuantitDet("AnyShortExces") = Val(Tr52D!fig_5 & "")
                    drQuantitDet("RawMaterial_Id") = Val("438")
                    daQuantitDet.Rows.Add(drQuantitDet)
                    Tr52D.MoveNext()
                End While
            End If
            ' The Close sits inside the year block because the matching Open is there too.
            Tr52D.Close()
        End If

        ' The finished/by-product section runs whatever the year. Only PrevyrManfact below depends
        ' on the same pre-2018 test.
        Tr52D.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_F')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Tr52D.RecordCount > 0 Then

            drFinishBp = daFinishBp.NewRow
            drFinishBp("FinishrByProd_Id") = Val("439")
            drFinishBp("ManfactrConcern_Id") = Val("437")
            daFinishBp.Rows.Add(drFinishBp)

            While Not Tr52D.EOF

                drQuantitDet = daQuantitDet.NewRow
                drQuantitDet("ItemName") = Mid(Trim(Tr52D!descr & ""), 1, 25)
                drQuantitDet("UnitOfMeasure") = Val(Tr52D!grp & "")
                drQuantitDet("OpeningStock") = Val(Tr52D!fig_1 & "")
                drQuantitDet("PurchaseQty") = Val(Tr52D!fig_2 & "")
                drQuantitDet("SaleQty") = Val(Tr52D!fig_3 & "")
                drQuantitDet("ClgStock") = Val(Tr52D!fig_4 & "")
                drQuantitDet("AnyShortExces") = Val(Tr52D!fig_5 & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then drQuantitDet("PrevyrManfact") = Val(Tr52D!fig_6 & "")
                drQuantitDet("FinishrByProd_Id") = Val("439")
                daQuantitDet.Rows.Add(drQuantitDet)
                Tr52D.MoveNext()
            End While
        End If
        Tr52D.Close()
        ' Releases the recordset after its final Close.
        Tr52D = Nothing

    End Sub

End Class
