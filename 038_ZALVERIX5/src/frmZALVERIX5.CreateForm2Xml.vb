' Loads one XSD schema into the shared DataSet ds, chosen by exact match on the GlYear string,
' then creates one ZALVERIX5 row with id 1. It stores the table and row in FormZALVERIX5 and
' FormZALVERIX5_ROW, then calls one of two fill routines. The schema must load first, because the
' table lookup depends on it.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the schema for GlYear, adds the first ZALVERIX5 row and fills the form; ds must already
    ''' hold a DataSet.
    ''' </summary>
    Private Sub CreateForm2Xml()
        If GlYear = "2007-08" Then
            ' Dropping the last five characters of dataPath gives the base folder, so
            ' "C:\App\Data" becomes "C:\App". A dataPath shorter than five characters makes the
            ' length negative, and Strings.Left throws.
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s.xsd")
        ElseIf GlYear = "2008-09" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s08.xsd")
        ElseIf GlYear = "2009-10" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s09.xsd")
        ElseIf GlYear = "2010-11" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s10.xsd")
        ElseIf GlYear = "2011-12" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s11.xsd")
        ElseIf GlYear = "2012-13" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s12.xsd")
        ElseIf GlYear = "2013-14" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX5s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2015.xsd")
        ElseIf GlYear = "2016-17" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2016.xsd")
        ElseIf GlYear = "2017-18" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2017.xsd")
        ElseIf GlYear = "2018-19" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2018.xsd")
        ElseIf GlYear = "2019-20" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2019.xsd")
        Else
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-5_2020.xsd")
        End If

        ' This is Nothing if the loaded schema has no ZALVERIX5 table, and then NewRow fails.
        FormZALVERIX5 = ds.Tables("ZALVERIX5")
        FormZALVERIX5_ROW = FormZALVERIX5.NewRow
        FormZALVERIX5_ROW("ZALVERIX5_Id") = Val("1")
        FormZALVERIX5.Rows.Add(FormZALVERIX5_ROW)
        ' The first four characters choose the fill routine: "2018-19" gives 2018 and calls
        ' FillMainForm, while "2019-20" calls FillMainForm2019. A non-numeric prefix gives Val 0,
        ' so it takes the older routine.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            Call FillMainForm()
        Else
            Call FillMainForm2019()
        End If


    End Sub

End Class
