' Builds an in-memory dataset for one return from the XSD schema that matches the year in Glyear.
' The schema is read into _dataSet, which must already exist. The main table is then chosen, one
' row is added to it, and the matching fill routine is called. The table, the row and ITRNO are
' kept in shared fields of the form class.
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    Private _dataSet As DataSet
    Private FormZALVERIX3 As DataTable
    Private FormZALVERIX3_ROW As DataRow

    Private Sub CreateForm2Xml()
        If Glyear = "2007-08" Then
            ' Strings.Left drops the last five characters of dataPath before "\eReturn" is added.
            ' For example, "C:\App\Data" becomes "C:\App\eReturn\ZALVERIX3s.xsd".
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s.xsd")
        ElseIf Glyear = "2008-09" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s08.xsd")
        ElseIf Glyear = "2009-10" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s09.xsd")
        ElseIf Glyear = "2010-11" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s10.xsd")
        ElseIf Glyear = "2011-12" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s11.xsd")
        ElseIf Glyear = "2012-13" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s12.xsd")
        ElseIf Glyear = "2013-14" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX3s13.xsd")
        ElseIf Glyear = "2014-15" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2014.xsd")
        ElseIf Glyear = "2015-16" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2015.xsd")
        ElseIf Glyear = "2016-17" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2016.xsd")
        ElseIf Glyear = "2017-18" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2017.xsd")
        ElseIf Glyear = "2018-19" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2018.xsd")
        ElseIf Glyear = "2019-20" Then
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2019.xsd")
        Else
            ' Any year not listed above, including later years, falls through to the 2020 schema.
            _dataSet.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2020.xsd")
        End If

        ' Val reads the leading four digits, so "2017-18" gives 2017; from that year the loaded
        ' schemas are ZALVERIX-2, whose main table is "ZALVERIX2".
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
            FormZALVERIX3 = _dataSet.Tables("ZALVERIX2")
            ITRNO = "ZALVERIX2"
        Else
            FormZALVERIX3 = _dataSet.Tables("ZALVERIX3")
            ITRNO = "ZALVERIX3"
        End If

        ' Tables returns Nothing when the schema has no table of that name, and NewRow would then
        ' throw.
        FormZALVERIX3_ROW = FormZALVERIX3.NewRow

        ' The key column is named after the table, e.g. "ZALVERIX2_Id"; this single row always gets id
        ' 1.
        FormZALVERIX3_ROW.Item(ITRNO & "_Id") = Val("1")
        ' The row is added to the table before filling starts.
        FormZALVERIX3.Rows.Add(FormZALVERIX3_ROW)

        ' Years 2017 and 2018 use the ZALVERIX2 table but still take FillMainForm. A Glyear with
        ' no leading digits gives Val 0 and also lands here.
        If Val(Mid(Glyear, 1, 4)) < 2019 Then
            FillMainForm()
        Else
            FillMainForm_2019()
        End If

    End Sub

End Class
