' Writes the section 54 exemption block of a JSON return and starts the XML form for the year held
' in GlYear. FillExDetJSON and FillExDetJSON25 group efile rows for the current Glcode by section
' code and stream each group through _jsonWriter. They add up a grand total and add any 54F amount
' into the shared Net54F. Each block ends with "},", so the caller must write another member after
' it. CreateForm2Xml loads a year-specific schema into ds, adds one row with Id 1 and passes
' control to FillMainForm or FillMainForm_2019. CloseJSon must come after the last write.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.FileIO
Imports SHDocVw
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO
Imports VB = Microsoft.VisualBasic


Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must already hold a DataSet before CreateForm2Xml runs, since the schema is read straight
    ''' into it.
    ''' </summary>
    Dim ds As DataSet
    ''' <summary>
    ''' Holds the ZALVERIX3 or ZALVERIX4 table, whichever the schema year selects.
    ''' </summary>
    Dim FormZALVERIX4 As DataTable
    Dim FormZALVERIX4_ROW As DataRow
    ''' <summary>
    ''' The SQL sums txt2 per txt1, so a section code with several efile rows becomes one entry.
    ''' Example: rows ("54", "100"), ("54", "50") and ("54f", "30") give amounts 150 and 30. The
    ''' grand total is 180, and Net54F grows by 30 because UCase turns "54f" into "54F".
    ''' </summary>
    Private Sub FillExDetJSON(ByVal TempNO As Double)
        Dim mExemptionGrandTotal As Double
        mExemptionGrandTotal = 0
        Dim mExemptionRECORDSET As New ADODB.Recordset
        ' A static cursor is needed because RecordCount is only reliable with it. Quotes in
        ' Glcode are doubled so they stay inside the SQL string. TempNO 5 gives the type 'EX_5'.
        mExemptionRECORDSET.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "' group by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows, nothing is written unless the TempNO 5 branch below applies.
        If mExemptionRECORDSET.RecordCount > 0 Then
            mExemptionRECORDSET.MoveFirst()
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While mExemptionRECORDSET.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionSecCode"":""" & UCase(mExemptionRECORDSET.Fields("txt1").Value.ToString & "") & """,")
                _jsonWriter.WriteLine("""ExemptionAmount"":" & mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                mExemptionGrandTotal = mExemptionGrandTotal + Val(mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                If UCase(mExemptionRECORDSET.Fields("txt1").Value.ToString & "") = "54F" Then
                    Net54F = Net54F + Val(mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                End If
                mExemptionRECORDSET.MoveNext()
                ' The separator is chosen after MoveNext, so every object gets a trailing comma
                ' except the last one in the array.
                If mExemptionRECORDSET.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            ' The grand total is written as a second member after the array, and the closing "},"
            ' leaves room for whatever the caller writes next.
            WriteJSON("],")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & mExemptionGrandTotal & "")
            WriteJSON("},")
        ElseIf TempNO = 5 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        mExemptionRECORDSET.Close()
        mExemptionRECORDSET = Nothing
    End Sub
    ''' <summary>
    ''' Produces the same output shape as FillExDetJSON, but counts only the efile rows whose txt10
    ''' equals TempBEAE. Quotes in TempBEAE are doubled before it goes into the SQL.
    ''' </summary>
    Private Sub FillExDetJSON25(ByVal TempNO As Double, ByVal TempBEAE As String)
        Dim mExemptionGrandTotal As Double
        mExemptionGrandTotal = 0
        Dim mExemptionRECORDSET As New ADODB.Recordset
        mExemptionRECORDSET.Open("select sum(val(txt2)) as [TOTTxt2],txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'EX_" & TempNO & "'  and txt10 = '" & Replace(TempBEAE, "'", "''") & "' group by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If mExemptionRECORDSET.RecordCount > 0 Then
            mExemptionRECORDSET.MoveFirst()
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54Dtls"":")
            WriteJSON("[")
            Do While mExemptionRECORDSET.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""ExemptionSecCode"":""" & UCase(mExemptionRECORDSET.Fields("txt1").Value.ToString & "") & """,")
                _jsonWriter.WriteLine("""ExemptionAmount"":" & mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                mExemptionGrandTotal = mExemptionGrandTotal + Val(mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                If UCase(mExemptionRECORDSET.Fields("txt1").Value.ToString & "") = "54F" Then
                    ' Both fill methods add to the same Net54F and never reset it, so calling both
                    ' for the same data counts the 54F amounts twice.
                    Net54F = Net54F + Val(mExemptionRECORDSET.Fields("tottxt2").Value.ToString & "")
                End If
                mExemptionRECORDSET.MoveNext()
                If mExemptionRECORDSET.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & mExemptionGrandTotal & "")
            WriteJSON("},")
        ElseIf TempNO = 5 And Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        mExemptionRECORDSET.Close()
        mExemptionRECORDSET = Nothing
    End Sub
    Public Sub CloseJSon()
        _jsonWriter.Close()
    End Sub
    ''' <summary>
    ''' Writes the structural brackets on lines of their own. Field lines are written directly to
    ''' _jsonWriter.
    ''' </summary>
    Public Sub WriteJSON(ByVal FSt As String)
        _jsonWriter.WriteLine(FSt)
    End Sub

    ''' <summary>
    ''' The schema chosen by GlYear defines the tables in ds. The table name and Id column are then
    ''' derived from the year, so the schema and ITRNO must agree.
    ''' </summary>
    Private Sub CreateForm2Xml()
        If GlYear = "2007-08" Then
            ' This drops the last five characters of dataPath, so "C:\App\Data" becomes "C:\App"
            ' and the schema is read from "C:\App\eReturn\ZALVERIX4s.xsd".
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s.xsd")
        ElseIf GlYear = "2008-09" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s08.xsd")
        ElseIf GlYear = "2009-10" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s09.xsd")
        ElseIf GlYear = "2010-11" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s10.xsd")
        ElseIf GlYear = "2011-12" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s11.xsd")
        ElseIf GlYear = "2012-13" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s12.xsd")
        ElseIf GlYear = "2013-14" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX4s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-4_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-4_2015.xsd")
        ElseIf GlYear = "2016-17" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-4_2016.xsd")
        ElseIf GlYear = "2017-18" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2017.xsd")
        ElseIf GlYear = "2018-19" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2018.xsd")
        ElseIf GlYear = "2019-20" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2019.xsd")
        Else
            ' Any GlYear not matched above, including years after 2020, falls back to the 2020
            ' schema.
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-3_2020.xsd")
        End If
        ' From 2017 on the schema's table is ZALVERIX3. ITRNO also prefixes the Id column name, as in
        ' "ZALVERIX3_Id".
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            FormZALVERIX4 = ds.Tables("ZALVERIX3")
            ITRNO = "ZALVERIX3"
        Else
            FormZALVERIX4 = ds.Tables("ZALVERIX4")
            ITRNO = "ZALVERIX4"
        End If
        FormZALVERIX4_ROW = FormZALVERIX4.NewRow
        ' The single row gets Id 1 in the "<ITRNO>_Id" column, which the schema must define.
        FormZALVERIX4_ROW(ITRNO & "_Id") = Val("1")
        FormZALVERIX4.Rows.Add(FormZALVERIX4_ROW)
        ' For example, "2018-19" goes to FillMainForm, while "2019-20" and later go to
        ' FillMainForm_2019.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            FillMainForm()
        Else
            FillMainForm_2019()
        End If

    End Sub

End Class
