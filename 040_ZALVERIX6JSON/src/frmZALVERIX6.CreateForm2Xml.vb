' Loads the XML schema for the assessment year in GlYear into ds, adds one row to its ZALVERIX6
' table and then fills the form through a fill routine chosen by that year. FindCapa separately
' turns a capacity description into a two-letter code. ds must already hold a DataSet before
' CreateForm2Xml runs, and the chosen schema must define a ZALVERIX6 table with a ZALVERIX6_Id
' column.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form
    Dim ds As DataSet
    Dim FormZALVERIX6 As DataTable
    Dim FormZALVERIX6_ROW As DataRow
    Private Function FindCapa(ByVal tempCapa As String) As String
        ' Both sides are upper-cased, so matching ignores case; any text that is not listed,
        ' including an empty string, returns "AS".
        Select Case UCase(tempCapa)
            Case UCase("Managing Director") : Return "MD"
            Case UCase("Director") : Return "DR"
            Case UCase("Representative assessee") : Return "RA"
            Case UCase("Principal Officer") : Return "PO"
            ' The first 25 characters of the long title also match, so a shortened value "OFFICIAL
            ' LIQUIDATOR/RESOL" still gives "OL".
            Case UCase("Official liquidator/Resolution Professional under NCLT"), Mid(UCase("Official liquidator/Resolution Professional under NCLT"), 1, 25) : Return "OL"
            Case Else : Return "AS"
        End Select
    End Function
    Private Sub CreateForm2Xml()
        If GlYear = "2007-08" Then
            ' The schema folder is dataPath minus its last five characters plus \eReturn, so
            ' "C:\Tax\Data" becomes "C:\Tax\eReturn\ZALVERIX6s.xsd".
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s.xsd")
        ElseIf GlYear = "2008-09" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s08.xsd")
        ElseIf GlYear = "2009-10" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s09.xsd")
        ElseIf GlYear = "2010-11" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s10.xsd")
        ElseIf GlYear = "2011-12" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s11.xsd")
        ElseIf GlYear = "2012-13" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s12.xsd")
        ElseIf GlYear = "2013-14" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX6s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2015.xsd")
        ElseIf GlYear = "2016-17" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2016.xsd")
        ElseIf GlYear = "2017-18" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2017.xsd")
        ElseIf GlYear = "2018-19" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2018.xsd")
        ElseIf GlYear = "2019-20" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2019.xsd")
        Else
            ' Any year not listed above, including later ones, falls back to the 2020 schema.
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-6_2020.xsd")
        End If
        FormZALVERIX6 = ds.Tables!ZALVERIX6
        FormZALVERIX6_ROW = FormZALVERIX6.NewRow
        FormZALVERIX6_ROW!ZALVERIX6_Id = Val("1")
        FormZALVERIX6.Rows.Add(FormZALVERIX6_ROW)
        ' "2018-19" gives 2018, so FillMainForm runs, while "2019-20" gives 2019 and takes
        ' FillMainForm_2019.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then 'FY <2019-20
            FillMainForm()
        Else   'FY >=2019-20
            FillMainForm_2019()
        End If
    End Sub
End Class
