' Copies the quantity-detail figures for the current Glcode from the ret_dep1 table into a DataSet
' and builds a parent/child tree of rows joined by fixed Id values. Data is read through ADO
' recordsets on the shared connection con and written into ADO.NET DataTables that must already
' exist in the DataSet. The parent PARTA_QD row (435) is added first. Next come the
' trading-concern row (436) and its QuantitDet item rows, then the manufacturing-concern row
' (437). Under 437 sit the raw-material row (438), written only for years before 2018, and the
' finished/by-product row (439). Each QuantitDet row points to its parent through whichever Id
' column is filled.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data
Partial Public Class clsMain

    ''' <summary>
    ''' Expects das to hold tables PARTA_QD, TradingConcern, QuantitDet, ManfactrConcern,
    ''' RawMaterial and FinishrByProd with the column names used below. Each New DataTable is
    ''' replaced at once by the table taken from das, so every row lands in the DataSet's own
    ''' tables.
    ''' </summary>
    Public Sub PartB_QD_Details(ByRef das As DataSet)
        Dim dt_PartA_QD As DataTable
        dt_PartA_QD = New DataTable
        dt_PartA_QD = das.Tables("PARTA_QD")
        Dim dr_PartA_QD As DataRow

        Dim dt_TradingConcern As DataTable
        dt_TradingConcern = New DataTable
        dt_TradingConcern = das.Tables("TradingConcern")
        Dim dr_TradingConcern As DataRow

        Dim dt_QtyDet As DataTable
        dt_QtyDet = New DataTable
        dt_QtyDet = das.Tables("QuantitDet")
        Dim dr_QtyDet As DataRow

        Dim dt_ManfactrConcern As DataTable
        dt_ManfactrConcern = New DataTable
        dt_ManfactrConcern = das.Tables("ManfactrConcern")
        Dim dr_ManfactrConcern As DataRow

        Dim dt_RawMaterial As DataTable
        dt_RawMaterial = New DataTable
        dt_RawMaterial = das.Tables("RawMaterial")
        Dim dr_RawMaterial As DataRow

        Dim dt_FinishrByProd As DataTable
        dt_FinishrByProd = New DataTable
        dt_FinishrByProd = das.Tables("FinishrByProd")
        Dim dr_FinishrByProd As DataRow

        Dim rs_ret_dep1 As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount. Every branch below depends on that count,
        ' and a server cursor can report -1.
        rs_ret_dep1.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the value stays inside the SQL literal. If no
        ' QD_T, QD_M or QD_F row has a non-null grp, the method exits without adding anything, not
        ' even the parent row.
        rs_ret_dep1.Open("select * from ret_dep1 " & _
        "where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_T' or d_type='QD_M' or d_type='QD_F') and (grp is not null)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_ret_dep1.RecordCount = 0 Then
            rs_ret_dep1.Close()
            Exit Sub
        Else
            rs_ret_dep1.MoveFirst()
        End If

        ' The parent row is added before any child row so children can refer to Id 435. The second
        ' column's name is built at run time from ITRNO followed by "_Id".
        dr_PartA_QD = dt_PartA_QD.NewRow
        dr_PartA_QD("PARTA_QD_Id") = Val("435")
        dr_PartA_QD(ITRNO & "_Id") = Val("1")
        dt_PartA_QD.Rows.Add(dr_PartA_QD)
        rs_ret_dep1.Close()

        ' The same recordset object is reopened after each Close. Trading rows must also have a
        ' non-null grp.
        rs_ret_dep1.Open("select * from ret_dep1 " & _
      "where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='QD_T' and (grp is not null)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_ret_dep1.RecordCount > 0 Then
            dr_TradingConcern = dt_TradingConcern.NewRow
            dr_TradingConcern("TradingConcern_Id") = Val("436")
            dr_TradingConcern("PARTA_QD_Id") = Val("435")
            dt_TradingConcern.Rows.Add(dr_TradingConcern)
            Do While rs_ret_dep1.EOF = False
                dr_QtyDet = dt_QtyDet.NewRow
                ' The name is trimmed and cut to its first 25 characters. Appending "" turns a
                ' Null field into an empty string, so Val gives 0 for a missing figure.
                dr_QtyDet("ItemName") = Mid(Trim(rs_ret_dep1.Fields("descr").Value & ""), 1, 25)
                ' grp is stored as a number. Val reads leading digits, so "12abc" gives 12 and a
                ' non-numeric value gives 0.
                dr_QtyDet("UnitOfMeasure") = Val(rs_ret_dep1.Fields("grp").Value & "")
                dr_QtyDet("OpeningStock") = Val(rs_ret_dep1.Fields("fig_1").Value & "")
                dr_QtyDet("PurchaseQty") = Val(rs_ret_dep1.Fields("fig_2").Value & "")

                dr_QtyDet("SaleQty") = Val(rs_ret_dep1.Fields("fig_3").Value & "")
                dr_QtyDet("ClgStock") = Val(rs_ret_dep1.Fields("fig_4").Value & "")
                dr_QtyDet("AnyShortExces") = Val(rs_ret_dep1.Fields("fig_5").Value & "")
                ' QuantitDet holds the item rows of all three sections, told apart only by which
                ' parent Id column is set.
                dr_QtyDet("TradingConcern_Id") = Val("436")
                dt_QtyDet.Rows.Add(dr_QtyDet)
                rs_ret_dep1.MoveNext()
            Loop
        End If
        rs_ret_dep1.Close()


        ' This query has no grp filter, so the manufacturing row can appear even when every QD_M
        ' and QD_F row has a null grp.
        rs_ret_dep1.Open("select * from ret_dep1 " & _
     "where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M' or d_type='QD_F')", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_ret_dep1.RecordCount > 0 Then
            dr_ManfactrConcern = dt_ManfactrConcern.NewRow
            dr_ManfactrConcern("ManfactrConcern_Id") = Val("437")
            dr_ManfactrConcern("PARTA_QD_Id") = Val("435")
            dt_ManfactrConcern.Rows.Add(dr_ManfactrConcern)
            ' GLManu is only ever set to True here, never cleared.
            GLManu = True
        End If
        rs_ret_dep1.Close()


        ' The first four characters of GlYear decide the year. For example, "2017-18" gives 2017,
        ' so the raw-material section is written, while "2018-19" skips it.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then

            rs_ret_dep1.Open("select * from ret_dep1 " & _
         "where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_M')", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rs_ret_dep1.RecordCount > 0 Then
                dr_RawMaterial = dt_RawMaterial.NewRow
                dr_RawMaterial("RawMaterial_Id") = Val("438")
                dr_RawMaterial("ManfactrConcern_Id") = Val("437")
                dt_RawMaterial.Rows.Add(dr_RawMaterial)
                Do While rs_ret_dep1.EOF = False
                    dr_QtyDet = dt_QtyDet.NewRow
                    dr_QtyDet("ItemName") = Mid(Trim(rs_ret_dep1.Fields("descr").Value & ""), 1, 25)
                    dr_QtyDet("UnitOfMeasure") = Val(rs_ret_dep1.Fields("grp").Value & "")
                    dr_QtyDet("OpeningStock") = Val(rs_ret_dep1.Fields("fig_1").Value & "")
                    dr_QtyDet("PurchaseQty") = Val(rs_ret_dep1.Fields("fig_2").Value & "")

                    dr_QtyDet("SaleQty") = Val(rs_ret_dep1.Fields("fig_3").Value & "")
                    dr_QtyDet("ClgStock") = Val(rs_ret_dep1.Fields("fig_4").Value & "")

                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        ' For raw material, the previous-year consumption is read from the name
                        ' field, the yield from fig_6 and the percentage yield from fig_7.
                        dr_QtyDet("PrevYrConsum") = Val(rs_ret_dep1.Fields("name").Value & "")
                        dr_QtyDet("yldFinisProd") = Val(rs_ret_dep1.Fields("fig_6").Value & "")
                        dr_QtyDet("PercentYld") = Val(rs_ret_dep1.Fields("fig_7").Value & "")
                    End If
                    dr_QtyDet("AnyShortExces") = Val(rs_ret_dep1.Fields("fig_5").Value & "")
                    dr_QtyDet("RawMaterial_Id") = Val("438")
                    dt_QtyDet.Rows.Add(dr_QtyDet)
                    rs_ret_dep1.MoveNext()
                Loop
            End If
            rs_ret_dep1.Close()
        End If

        ' The finished/by-product section is written for every year. Only its PrevyrManfact column
        ' depends on the year.
        rs_ret_dep1.Open("select * from ret_dep1 " & _
"where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='QD_F')", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_ret_dep1.RecordCount > 0 Then
            dr_FinishrByProd = dt_FinishrByProd.NewRow
            dr_FinishrByProd("FinishrByProd_Id") = Val("439")
            dr_FinishrByProd("ManfactrConcern_Id") = Val("437")
            dt_FinishrByProd.Rows.Add(dr_FinishrByProd)
            Do While rs_ret_dep1.EOF = False
                dr_QtyDet = dt_QtyDet.NewRow
                dr_QtyDet("ItemName") = Mid(Trim(rs_ret_dep1.Fields("descr").Value & ""), 1, 25)
                dr_QtyDet("UnitOfMeasure") = Val(rs_ret_dep1.Fields("grp").Value & "")
                dr_QtyDet("OpeningStock") = Val(rs_ret_dep1.Fields("fig_1").Value & "")
                dr_QtyDet("PurchaseQty") = Val(rs_ret_dep1.Fields("fig_2").Value & "")

                dr_QtyDet("SaleQty") = Val(rs_ret_dep1.Fields("fig_3").Value & "")
                dr_QtyDet("ClgStock") = Val(rs_ret_dep1.Fields("fig_4").Value & "")

                dr_QtyDet("AnyShortExces") = Val(rs_ret_dep1.Fields("fig_5").Value & "")
                ' From 2018 on, PrevyrManfact is left unset for each item.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then dr_QtyDet("PrevyrManfact") = Val(rs_ret_dep1.Fields("fig_6").Value & "")
                dr_QtyDet("FinishrByProd_Id") = Val("439")
                dt_QtyDet.Rows.Add(dr_QtyDet)
                rs_ret_dep1.MoveNext()
            Loop
        End If
        rs_ret_dep1.Close()
        ' The recordset is released after its last Close.
        rs_ret_dep1 = Nothing

    End Sub


End Class
