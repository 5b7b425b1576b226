' Loads one JSON file holding a FORM3CB or FORM3CA object into the Access file Data\TempXML.mdb,
' one table per JSON section, then writes column 1 of the DGV1 grid to
' StartupPath\<TempFileNm>.txt. Form1_Load opens the shared CnnTemp connection. When the program
' is started with arguments, Form1_Load runs the import hidden and ends the process; otherwise
' CmdRead runs it for the path in TxtPath. Form3CDReadiJsonDetail resets the grid, lets
' CreatTables add any missing tables, parses the text, empties the tables and inserts rows through
' the shared Cmd1 command. A parse or SQL failure inside its Try returns the error text instead
' and skips the output file.
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.OleDb
Public Class Form1
    Public JSONSs As JsonSerializerSettings
    ''' <summary>
    ''' Opened only by Form3CDReadiJsonDetail against Data\TempXML.mdb. The commands in this class
    ''' are bound to CnnTemp, not to this object.
    ''' </summary>
    Dim conn As New Odbc.OdbcConnection
    ''' <summary>
    ''' Shared by CreatTables and the import. Its Connection must point at an open CnnTemp before
    ''' CreatTables runs, and the import sets that first. Each statement overwrites CommandText, so
    ''' the command only ever holds the latest SQL.
    ''' </summary>
    Dim Cmd1 As New Odbc.OdbcCommand
    ''' <summary>
    ''' Base name of the output text file. It is the second command-line argument, or "Test" when
    ''' the form starts without arguments; WriteFile adds ".txt" and puts the file in the startup
    ''' folder.
    ''' </summary>
    Dim TempFileNm As String
    ''' <summary>
    ''' Creates every table the import later clears and fills. It runs its statements on Cmd1, so
    ''' Cmd1.Connection must already be set and open.
    ''' </summary>
    Sub CreatTables()
        ' With Resume Next, a CREATE that fails is skipped and the next statement still runs. A
        ' table left from an earlier run makes its CREATE fail, so calling this on every import
        ' keeps existing tables and their columns and only adds the missing ones.
        On Error Resume Next
        Dim BTN As Object
        BTN = "Form3cdFlags"
        ' F3CB_Id and the two Form3cdSec562 flag columns are defined here but are not in the
        ' column list of the import's insert, so they are never filled from the JSON.
        Cmd1.CommandText = " Create Table Form3cdFlags (  ChngMethodOfAcc varchar(255) " & _
            ",  ChngShareSec79 varchar(255) " & _
            ",  ComplyXVIIB varchar(255) " & _
            ",  ChangeInPartner varchar(255) " & _
            ",  ChangeNaturBuisnes varchar(255) " & _
            ",  BookOfAcnt varchar(255) " & _
            ",  PrftLoassAcnt varchar(255) " & _
            ",  Sec145 varchar(255) " & _
            ",  Sec145A varchar(255) " & _
            ",  Sec40A3 varchar(255) " & _
            ",  Sec40A3A varchar(255) " & _
            ",  SalesTax varchar(255) " & _
            ",  VATPY varchar(255) " & _
            ",  Section69D varchar(255) " & _
            ",  SectionDed varchar(255) " & _
            ",  TaxPrescTime varchar(255) " & _
            ",  Sec201_1A_206_C7 varchar(255) " & _
            ",  Form3cdSec562viiaFlag varchar(255) " & _
            ",  Form3cdSec562viibFlag varchar(255) " & _
            ",  F3CB_Id double  )"
        Cmd1.ExecuteNonQuery()

        ' The three amount columns of this table are double. Every other amount column created in
        ' this method is varchar(255), so only this table gets numbers rather than text from the
        ' import.
        Cmd1.CommandText = "Create Table Form3cdAmtInadm40AAmtDebit (  Particulars varchar(255) " & _
            ",  Section varchar(255) " & _
            ",  AmountDebitPl double " & _
            ",  AmountAdmisible double " & _
            ",  AmountInAdmisible double " & _
            ",  Remarks varchar(255)  )"
        Cmd1.ExecuteNonQuery()

        ' Receives rows from three JSON sections: Form3cdChngMethAccDtl,
        ' Form3cdChngMethAccValChange and Form3cdChngMethAccVal. Its Form3cdChngMethAccVal_Id
        ' column is never written by the import.
        Cmd1.CommandText = "Create Table Form3cdChngMethAccValPK (  AccType varchar(255) " & _
            ",  Detail varchar(255) " & _
            ",  IncreaseProfits varchar(255) " & _
            ",  DecreaseProfits varchar(255) " & _
            ",  Form3cdChngMethAccVal_Id double  )"
        Cmd1.ExecuteNonQuery()

        ' Paired with Form3cdTradeRawProdDetPK through Form3cdTradeRawProdDet_Id, which the import
        ' sets to the item's position in the JSON array.
        Cmd1.CommandText = "Create Table Form3cdTradeRawProdDet (  Form3cdTradeRawProdDet_Id double " & _
            ",  ItemName varchar(255) " & _
            ",  Unit varchar(255) " & _
            ",  OpeningStock varchar(255) " & _
            ",  PurchasePy varchar(255) " & _
            ",  SalesDurPy varchar(255) " & _
            ",  ClosingStock varchar(255) " & _
            ",  ShortageExcess varchar(255) " & _
            ",  F3CB_Id double ,  ConsumptionManufacPy varchar(255) " & _
            ",  FinishedProdYield varchar(255) " & _
            ",  PercentageYield varchar(255))"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdTradeRawProdDetPK (  ConcernType varchar(255) ,  Form3cdTradeRawProdDet_Id double  )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdIncExpPriorPlAcc (  TType varchar(255) " & _
            ",  Particulars varchar(255) " & _
            ",  Amount varchar(255) " & _
            ",  PriorYear varchar(255) )"

        Cmd1.ExecuteNonQuery()


        Cmd1.CommandText = "Create Table Form3cdProfGainsTaxSec41 (  NameOfParty varchar(255) " & _
            ",  Amount varchar(255) " & _
            ",  SectionNo varchar(255) " & _
            ",  Description varchar(255) " & _
            ",  Computation varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdProfGainsTax (  SectionNo varchar(255) " & _
            ",  Description varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdExpOth (  ExpenditureType varchar(255) " & _
            ",  Details varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()


        Cmd1.CommandText = "Create Table Form3cdDebPLExpnditure (  ParticularType varchar(255) " & _
            ",  Particulars varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdEmpBonusComm (  DetailsUs36 varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdDrawbackRefundetc (  Description varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdAmtNotCreditPk (  TableType varchar(255) " & _
            ",  TypeOfAmt varchar(255) " & _
            ",  Description varchar(255) )"
        Cmd1.ExecuteNonQuery()
        ' Holds the single valuation-method row whose text is chosen from ChangeType; F3CB_Id is
        ' not written by the import.
        Cmd1.CommandText = "Create Table MethodValCS (  ChangeType varchar(255) " & _
              ",  F3CB_Id double  )"
        Cmd1.ExecuteNonQuery()
        ' Same columns as Form3cdAmtNotCreditPk. The import only empties this table and sends the
        ' Form3cdAmtNotCredit section's rows to the Pk table.
        Cmd1.CommandText = "Create Table Form3cdAmtNotCredit (  TableType varchar(255) " & _
            ",  TypeOfAmt varchar(255) " & _
            ",  Description varchar(255) )"
        Cmd1.ExecuteNonQuery()

        Cmd1.CommandText = "Create Table Form3cdEmpPfSuperann (  NatureOfFund varchar(255) " & _
            ",  Amount varchar(255) " & _
            ",  DueDate varchar(255) " & _
            ",  ActualAmount varchar(255) " & _
            ",  ActualDate varchar(255) )"
        Cmd1.ExecuteNonQuery()


        Cmd1.CommandText = "Create Table Form3cdUnpaidStrySec43b (  LiabilityType varchar(255) " & _
            ",  Section varchar(255) " & _
            ",  Description varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()

        ' Same shape as Form3cdUnpaidStrySec43b; each table is filled from its own JSON array with
        ' the same field names.
        Cmd1.CommandText = "Create Table Form3cdUnpaidStrySec43b3 (  LiabilityType varchar(255) " & _
            ",  Section varchar(255) " & _
            ",  Description varchar(255) " & _
            ",  Amount varchar(255) )"
        Cmd1.ExecuteNonQuery()


        Cmd1.CommandText = "Create Table Form3cdInadm (  ParticularType varchar(255) " & _
            ",  Particulars varchar(255) " & _
            ",  Amount varchar(255) " & _
            ",  OtherAmount varchar(255) )"
        Cmd1.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value stays inside its '...' literal in the concatenated SQL:
    ''' it's becomes it''s. Each JSON string that an insert below quotes into its statement passes
    ''' through here.
    ''' </summary>
    Private Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Runs the whole import for one file. The return value is set only on the error paths, to the
    ''' JSON error message or the caught exception text; after a successful import it stays Nothing
    ''' and the output file has been written.
    ''' </summary>
    Public Function Form3CDReadiJsonDetail(ByVal TempFileName As String) As String
        Dim I As Integer
        Dim j As Integer
        ' Clears DGV1 and rebuilds its columns first, so WriteFile at the end dumps only rows
        ' belonging to this run.
        Fill_DGV1()
        Cmd1.Connection = CnnTemp
        Dim Dt As New DataTable
        Dim ConnStr As String
        Try
            ' Jet 4.0 is tried first, with the Access ODBC driver as the fallback when Jet cannot open the file.
            ' If the fallback Open also fails, the exception leaves this function before any table is
            ' created or cleared.
            ConnStr = "Provider=Microsoft.jet.oledb.4.0;Data Source=" & Application.StartupPath & "\Data\TempXML.mdb"
            conn.ConnectionString = ConnStr
            conn.Open()

        Catch ex As Exception

            ConnStr = "Driver={Microsoft Access Driver (*.mdb)};DBQ=" & Application.StartupPath & "\Data\TempXML.mdb"
            conn.ConnectionString = ConnStr
            conn.Open()

        End Try

        ' CreatTables and every Delete and Insert below run on this binding, so CnnTemp must
        ' already be open when this function is called.
        Cmd1.Connection = CnnTemp

        ' Runs before any Delete, so each table the import clears and fills exists even on a
        ' freshly copied database.
        CreatTables()
        Dim ErrStr As String
        ' ReadAllText sits outside any Try, so a missing or unreadable file raises to the caller
        ' instead of coming back as a returned message.
        Dim ResultStr As String = IO.File.ReadAllText(TempFileName)
        ' An empty file skips all parsing and deleting, so the tables keep the previous import's
        ' rows, yet control still reaches WriteFile.
        If ResultStr <> "" Then
            ' Strips two fixed character sequences from the raw text, then splits it on the @#@
            ' marker. The loop below reads only segment 0, so "A@#@B" imports just A.
            Dim Itm() As String = Split(Replace(Replace(ResultStr, "â€œ", ""), "â€?", ""), "@#@")
            For I = 0 To 0
                ResultStr = Itm(I)
                If ResultStr <> "" Then
                    ' Text without a "data": key is wrapped into one: {"FORM3CB":{...}} becomes
                    ' {"data":{"FORM3CB":{...}}}, so the lookups below can always start from a
                    ' data property.
                    Dim K As Integer = InStr(ResultStr, """data"":")
                    If K = 0 Then
                        ResultStr = """data"":" & ResultStr
                        ResultStr = "{" & ResultStr & "}"
                    End If

                    Try
                        ' JObject.Parse throws on text that is not a single JSON object, and the
                        ' Catch below returns that message.
                        Dim AcnutPO As JObject = JObject.Parse(ResultStr)
                        Dim FVChallanInfo As JObject = AcnutPO.SelectToken("data")
                        ' FORM3CB is looked up first; only when it is missing does the code fall
                        ' back to FORM3CA and its F3CA child. If data holds neither, the
                        ' SelectToken call on Nothing throws and the Catch returns that
                        ' exception's text.
                        Dim FORM3CA As JObject = FVChallanInfo.SelectToken("FORM3CB")
                        Dim Form3cdCA As JObject
                        If IsNothing(FORM3CA) = True Then
                            FORM3CA = FVChallanInfo.SelectToken("FORM3CA")
                            Form3cdCA = FORM3CA.SelectToken("F3CA")
                        Else
                            Form3cdCA = FORM3CA.SelectToken("F3CB")
                        End If
                        ' Every table is emptied before Form3cdCA is tested, so a file with no
                        ' form object still leaves the tables empty rather than holding the
                        ' previous import. The inserts are not wrapped in a transaction, so a
                        ' failure partway through leaves the rows written up to that point.
                        Cmd1.CommandText = "Delete from Form3cdFlags"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdChngMethAccValPK"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdTradeRawProdDet"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdTradeRawProdDetPK"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdIncExpPriorPlAcc"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdProfGainsTaxSec41"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdProfGainsTax"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdExpOth"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdDebPLExpnditure"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdEmpBonusComm"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdDrawbackRefundetc"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdAmtNotCreditPk"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdChngMethAccValPK"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from MethodValCS"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdAmtNotCredit"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdEmpPfSuperann"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdUnpaidStrySec43b"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdUnpaidStrySec43b3"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdInadm"
                        Cmd1.ExecuteNonQuery()
                        Cmd1.CommandText = "Delete from Form3cdAmtInadm40AAmtDebit"
                        Cmd1.ExecuteNonQuery()
                        ' Each section below is optional. A missing key gives Nothing and its
                        ' block is skipped; a present key is read field by field, with one INSERT
                        ' per element.
                        If IsNothing(Form3cdCA) = False Then
                            Dim ourCaList As JArray
                            Dim ourList As JArray
                            Dim FORM3CdObj As JObject
                            Dim Form3cdChngMethAccValObject As JObject
                            Dim FLtObject, RateObject, MulObject, HObject As JArray
                            Dim dt1, dt2, dt3, chk As String
                            Dim ChActType, ChDetail As String
                            Dim idx, idx1, idx2, idx3, idx4, idx5 As Integer
                            Dim CnCh As Integer
                            Dim Dval1 As Double
                            Dim makeactuald1 As String
                            Dim GG As Double
                            Dim PartyCD As String

                            Dim ParticularType, Particulars, Amount, OtherAmount As String
                            Dim DebPlParticularType, DebPlParticulars, DebPlAmount, DebPlOtherAmount As String
                            Dim AmtDebitPl, AmtAdmisible, AmtInAdmisible, Section, Remarks As String
                            Dim ChangeType, Detail, increaseP, decreaseP As String

                            Dim ConcernType, ItmName, unit, openStock, PurchaseQty, SaleQty, CloseStock, shortsExcess As String
                            Dim ChngMethodOfAcc, ChngShareSec79, ComplyXVIIB, ChangeInPartner, ChangeNaturBuisnes, BookOfAcnt As String
                            Dim PrftLoassAcnt, Sec145, Sec145A, Sec40A3, Sec40A3A, SalesTax, VATPY, Section69D, SectionDed, TaxPrescTime As String
                            Dim Sec201_1A_206_C7 As String
                            Dim Form3cdChngMedAccVCA, ChangeMedAccVCP_AccTypeCA, ChangeMedAccVCP_DetailCA As String
                            Dim ConsumptionManufacCA, YieldCA, PercentYieldCA As String
                            Dim NameOfParty, Sec41Amount, Sec41SectionNo, Sec41Description, Sec41Computation As String
                            Dim SectionNo, TaxDescription, TaxAmount As String
                            Dim ExpenditureType, ChgexpAmount, CHgexpDetails As String
                            Dim PL_Type, IncExpParticulars, IncExpAmount, IncExpPriorYear As String
                            Dim NatureOfFundCA, AmountCA, DueDateCA, ActAmountCA, ActDateCA, DueDateCAd, ActDateCAd As String
                            Dim Section43bLibType, Section43bSectionNo, Section43bDescription, Section43bAmount As String
                            Dim Section43bLibType3, Section43bSectionNo3, Section43bDescription3, Section43bAmount3 As String
                            Dim SalesDurPYCA, ClosingStockCA, ShortageExcessCA As String

                            Dim ChngMethodOfAccCA, ChngShareSec79CA, ComplyXVIIBCA As String
                            Dim ChangeInPartnerCA, ChangeNaturBuisnesCA, BookOfAcntCA As String
                            Dim PrftLoassAcntCA, Sec145_CA, Sec145A_CA, Sec40A3_CA, Sec40A3A_CA, SalesTaxCA, VATPYCA As String
                            Dim Section69D_CA, SectionDed_CA, TaxPrescTimeCA, Sec201_1A_206_C7_CA As String
                            Dim Expenditure, ExpendAmount As String
                            Dim TaxRelatedDetail As String

                            PartyCD = ""
                            ' Form3cdChngMethAccDtl is a single object, not an array, so it adds
                            ' at most one row.
                            Form3cdChngMethAccValObject = Form3cdCA.SelectToken("Form3cdChngMethAccDtl")


                            If IsNothing(Form3cdChngMethAccValObject) = False Then
                                ChangeMedAccVCP_AccTypeCA = Form3cdChngMethAccValObject.SelectToken("AccType")

                                ChangeMedAccVCP_DetailCA = Form3cdChngMethAccValObject.SelectToken("Detail")

                                ' Detail code "02" is stored as Mercantile system; any other
                                ' value, including a missing one, becomes Cash System.
                                Cmd1.CommandText = "Insert Into Form3cdChngMethAccValPK (AccType,Detail) values ('" & SqlText(ChangeMedAccVCP_AccTypeCA) & "','" & IIf(ChangeMedAccVCP_DetailCA = "02", "Mercantile system", "Cash System") & "' )"
                                Cmd1.ExecuteNonQuery()
                            End If

                            ' Form3cdFlags gets at most one row per import, carrying each of the
                            ' 17 listed flags as a quoted text value.
                            Form3cdChngMethAccValObject = Form3cdCA.SelectToken("Form3cdFlags")


                            If IsNothing(Form3cdChngMethAccValObject) = False Then
                                ChngMethodOfAccCA = Form3cdChngMethAccValObject.SelectToken("ChngMethodOfAcc")
                                ChngShareSec79CA = Form3cdChngMethAccValObject.SelectToken("ChngShareSec79")
                                ComplyXVIIBCA = Form3cdChngMethAccValObject.SelectToken("ComplyXVIIB")
                                ChangeInPartnerCA = Form3cdChngMethAccValObject.SelectToken("ChangeInPartner")
                                ChangeNaturBuisnesCA = Form3cdChngMethAccValObject.SelectToken("ChangeNaturBuisnes")
                                BookOfAcntCA = Form3cdChngMethAccValObject.SelectToken("BookOfAcnt")
                                PrftLoassAcntCA = Form3cdChngMethAccValObject.SelectToken("PrftLoassAcnt")
                                Sec145_CA = Form3cdChngMethAccValObject.SelectToken("Sec145")
                                Sec145A_CA = Form3cdChngMethAccValObject.SelectToken("Sec145A")
                                Sec40A3_CA = Form3cdChngMethAccValObject.SelectToken("Sec40A3")
                                Sec40A3A_CA = Form3cdChngMethAccValObject.SelectToken("Sec40A3A")
                                SalesTaxCA = Form3cdChngMethAccValObject.SelectToken("SalesTax")
                                VATPYCA = Form3cdChngMethAccValObject.SelectToken("VATPY")
                                Section69D_CA = Form3cdChngMethAccValObject.SelectToken("Section69D")
                                SectionDed_CA = Form3cdChngMethAccValObject.SelectToken("SectionDed")
                                TaxPrescTimeCA = Form3cdChngMethAccValObject.SelectToken("TaxPrescTime")
                                Sec201_1A_206_C7_CA = Form3cdChngMethAccValObject.SelectToken("Sec201_1A_206_C7")
                                Cmd1.CommandText = "Insert Into Form3cdFlags (ChngMethodOfAcc,ChngShareSec79,ComplyXVIIB,ChangeInPartner,ChangeNaturBuisnes,BookOfAcnt,PrftLoassAcnt,Sec145,Sec145A,Sec40A3,Sec40A3A,SalesTax,VATPY,Section69D,SectionDed,TaxPrescTime,Sec201_1A_206_C7) values   ('" & SqlText(ChngMethodOfAccCA) & "','" & SqlText(ChngShareSec79CA) & "','" & SqlText(ComplyXVIIBCA) & "','" & SqlText(ChangeInPartnerCA) & "','" & SqlText(ChangeNaturBuisnesCA) & "','" & SqlText(BookOfAcntCA) & "','" & SqlText(PrftLoassAcntCA) & "','" & SqlText(Sec145_CA) & "','" & SqlText(Sec145A_CA) & "','" & SqlText(Sec40A3_CA) & "','" & SqlText(Sec40A3A_CA) & "','" & SqlText(SalesTaxCA) & "','" & SqlText(VATPYCA) & "','" & SqlText(Section69D_CA) & "','" & SqlText(SectionDed_CA) & "','" & SqlText(TaxPrescTimeCA) & "','" & SqlText(Sec201_1A_206_C7_CA) & "')"
                                Cmd1.ExecuteNonQuery()
                            End If

                            ' One Form3cdInadm row per array element, with all four values kept as
                            ' text.
                            ourList = Form3cdCA.SelectToken("Form3cdInadm")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    ParticularType = ourList(Idx).SelectToken("ParticularType")
                                    Particulars = ourList(Idx).SelectToken("Particulars")
                                    Amount = ourList(Idx).SelectToken("Amount")
                                    OtherAmount = ourList(Idx).SelectToken("OtherAmount")
                                    Cmd1.CommandText = "Insert Into Form3cdInadm (ParticularType,Particulars,Amount,OtherAmount) values ('" & SqlText(ParticularType) & "','" & SqlText(Particulars) & "','" & SqlText(Amount) & "','" & SqlText(OtherAmount) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If

                            ourList = Form3cdCA.SelectToken("Form3cdAmtInadm40AAmtDebit")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    Particulars = ourList(Idx).SelectToken("Particulars")
                                    Section = ourList(Idx).SelectToken("Section")
                                    AmtDebitPl = ourList(Idx).SelectToken("AmountDebitPl")
                                    AmtAdmisible = ourList(Idx).SelectToken("AmountAdmisible")
                                    AmtInAdmisible = ourList(Idx).SelectToken("AmountInAdmisible")
                                    Remarks = ourList(Idx).SelectToken("Remarks")
                                    ' The three amounts go through Val and are written unquoted
                                    ' into the double columns: "250.75" gives 250.75 and an empty
                                    ' string gives 0. Val stops at the first character it cannot
                                    ' read as part of a number.
                                    Cmd1.CommandText = "Insert Into Form3cdAmtInadm40AAmtDebit (Particulars,Section,AmountDebitPl,AmountAdmisible,AmountInAdmisible,Remarks) values ('" & SqlText(Particulars) & "','" & SqlText(Section) & "'," & Val(AmtDebitPl) & "," & Val(AmtAdmisible) & "," & Val(AmtInAdmisible) & ",'" & SqlText(Remarks) & "'  )"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If
                            ' These rows go into the same Form3cdChngMethAccValPK table as the Dtl
                            ' row above, with the JSON field Icds stored in the Detail column.
                            Form3cdChngMethAccValObject = Form3cdCA.SelectToken("Form3cdChngMethAccValChange")
                            If IsNothing(Form3cdChngMethAccValObject) = False Then


                                Dim ourList1 As JArray
                                ourList1 = Form3cdChngMethAccValObject.SelectToken("Form3cdChngMethAccValChangePK")
                                If IsNothing(ourList1) = False Then
                                    For Idx1 = 0 To ourList1.Count - 1
                                        ChangeMedAccVCP_AccTypeCA = ourList1(Idx1).SelectToken("AccType")
                                        ChangeMedAccVCP_DetailCA = ourList1(Idx1).SelectToken("Icds")
                                        increaseP = ourList1(Idx1).SelectToken("IncreaseProfits")
                                        decreaseP = ourList1(Idx1).SelectToken("DecreaseProfits")
                                        Cmd1.CommandText = "Insert Into Form3cdChngMethAccValPK (AccType,Detail,IncreaseProfits,DecreaseProfits) values ('" & SqlText(ChangeMedAccVCP_AccTypeCA) & "','" & SqlText(ChangeMedAccVCP_DetailCA) & "','" & SqlText(increaseP) & "','" & SqlText(decreaseP) & "')"
                                        Cmd1.ExecuteNonQuery()

                                    Next
                                End If
                            End If

                            ' ChangeType "1" maps to At Cost and "2" to At Market Rate. Any other
                            ' value, including a missing one, stores Cost Or Market Which Is Less,
                            ' so exactly one row is written whenever the MethodValCS object
                            ' exists.
                            Form3cdChngMethAccValObject = Form3cdCA.SelectToken("MethodValCS")


                            If IsNothing(Form3cdChngMethAccValObject) = False Then
                                DebPlAmount = Form3cdChngMethAccValObject.SelectToken("ChangeType")
                                If DebPlAmount = "1" Then
                                    Cmd1.CommandText = "Insert Into MethodValCS (ChangeType) values ('At Cost' )"
                                ElseIf DebPlAmount = "2" Then
                                    Cmd1.CommandText = "Insert Into MethodValCS (ChangeType) values ('At Market Rate' )"
                                Else
                                    Cmd1.CommandText = "Insert Into MethodValCS (ChangeType) values ('Cost Or Market Which Is Less' )"
                                End If
                                Cmd1.ExecuteNonQuery()

                            End If


                            ' Each element carries its own Form3cdChngMethAccValPK array, but only
                            ' entry 0 is read and any later entries are ignored. An element whose
                            ' array is missing or empty makes the index throw, which ends the
                            ' import through the Catch.
                            ourList = Form3cdCA.SelectToken("Form3cdChngMethAccVal")
                            If IsNothing(ourList) = False Then
                                For Idx1 = 0 To ourList.Count - 1
                                    Dim FORM3cdChngMethAccValPK As JArray

                                    FORM3cdChngMethAccValPK = ourList(Idx1).SelectToken("Form3cdChngMethAccValPK")


                                    ChangeMedAccVCP_AccTypeCA = FORM3cdChngMethAccValPK(0).SelectToken("AccType")


                                    ChangeMedAccVCP_DetailCA = FORM3cdChngMethAccValPK(0).SelectToken("Particulars")


                                    increaseP = FORM3cdChngMethAccValPK(0).SelectToken("IncreaseProfits")


                                    decreaseP = FORM3cdChngMethAccValPK(0).SelectToken("DecreaseProfits")

                                    Cmd1.CommandText = "Insert Into Form3cdChngMethAccValPK (AccType,Detail,IncreaseProfits,DecreaseProfits) values ('" & SqlText(ChangeMedAccVCP_AccTypeCA) & "','" & SqlText(ChangeMedAccVCP_DetailCA) & "','" & SqlText(increaseP) & "','" & SqlText(decreaseP) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If

                            ' The three values come from each element's nested
                            ' Form3cdAmtNotCreditPk object and go into the table of that name. An
                            ' element without the nested object throws and ends the import. The
                            ' flag-named locals only serve as scratch holders here.
                            ourList = Form3cdCA.SelectToken("Form3cdAmtNotCredit")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    ChngShareSec79CA = ourList(Idx)("Form3cdAmtNotCreditPk").SelectToken("TableType")
                                    ChangeInPartnerCA = ourList(Idx)("Form3cdAmtNotCreditPk").SelectToken("TypeOfAmt")
                                    PrftLoassAcntCA = ourList(Idx)("Form3cdAmtNotCreditPk").SelectToken("Description")
                                    Cmd1.CommandText = "Insert Into Form3cdAmtNotCreditPk (TableType,TypeOfAmt,Description) values ('" & SqlText(ChngShareSec79CA) & "','" & SqlText(ChangeInPartnerCA) & "','" & SqlText(PrftLoassAcntCA) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next

                            End If

                            ' Description and Amount are stored as text; the flag-named locals are
                            ' reused as scratch holders.
                            ourList = Form3cdCA.SelectToken("Form3cdDrawbackRefundetc")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1

                                    SectionDed_CA = ourList(Idx).SelectToken("Description")
                                    BookOfAcntCA = ourList(Idx).SelectToken("Amount")
                                    Cmd1.CommandText = "Insert Into Form3cdDrawbackRefundetc (Description,Amount) values ('" & SqlText(SectionDed_CA) & "','" & SqlText(BookOfAcntCA) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                            ' DetailsUs36 and Amount are stored as text, one row per element.
                            ourList = Form3cdCA.SelectToken("Form3cdEmpBonusComm")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1

                                    PrftLoassAcntCA = ourList(Idx).SelectToken("DetailsUs36")
                                    Sec145_CA = ourList(Idx).SelectToken("Amount")
                                    Cmd1.CommandText = "Insert Into Form3cdEmpBonusComm (DetailsUs36,Amount) values ('" & SqlText(PrftLoassAcntCA) & "','" & SqlText(Sec145_CA) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                            ' One row per element, with ParticularType, Particulars and Amount
                            ' kept as text.
                            ourList = Form3cdCA.SelectToken("Form3cdDebPLExpnditure")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    DebPlParticularType = ourList(Idx).SelectToken("ParticularType")
                                    DebPlParticulars = ourList(Idx).SelectToken("Particulars")
                                    DebPlAmount = ourList(Idx).SelectToken("Amount")

                                    Cmd1.CommandText = "Insert Into Form3cdDebPLExpnditure (ParticularType,Particulars,Amount) values ('" & SqlText(DebPlParticularType) & "','" & SqlText(DebPlParticulars) & "','" & SqlText(DebPlAmount) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                            ' Only ExpenditureType and Amount from each element's nested
                            ' Form3cdExpOthPK object are stored, so the table's Details column is
                            ' never written.
                            ourList = Form3cdCA.SelectToken("Form3cdExpOth")

                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    Expenditure = ourList(Idx)("Form3cdExpOthPK").SelectToken("ExpenditureType")
                                    ExpendAmount = ourList(Idx)("Form3cdExpOthPK").SelectToken("Amount")

                                    Cmd1.CommandText = "Insert Into Form3cdExpOth (ExpenditureType,Amount) values ('" & SqlText(Expenditure) & "','" & SqlText(ExpendAmount) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                            ' SectionNo, Description and Amount are stored as text, one row per
                            ' element.
                            ourList = Form3cdCA.SelectToken("Form3cdProfGainsTax")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    SectionNo = ourList(Idx).SelectToken("SectionNo")
                                    TaxDescription = ourList(Idx).SelectToken("Description")
                                    TaxAmount = ourList(Idx).SelectToken("Amount")

                                    Cmd1.CommandText = "Insert Into Form3cdProfGainsTax (SectionNo,Description,Amount) values ('" & SqlText(SectionNo) & "','" & SqlText(TaxDescription) & "','" & SqlText(TaxAmount) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If

                            ' All five values are text. The column list maps them by name, so
                            ' their order in the statement does not need to match the order they
                            ' are read in.
                            ourList = Form3cdCA.SelectToken("Form3cdProfGainsTaxSec41")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    NameOfParty = ourList(Idx).SelectToken("NameOfParty")
                                    Sec41SectionNo = ourList(Idx).SelectToken("SectionNo")
                                    Sec41Amount = ourList(Idx).SelectToken("Amount")
                                    Sec41Description = ourList(Idx).SelectToken("Description")
                                    Sec41Computation = ourList(Idx).SelectToken("Computation")
                                    Cmd1.CommandText = "Insert Into Form3cdProfGainsTaxSec41 (NameOfParty,Amount,SectionNo,Description,Computation) values ('" & SqlText(NameOfParty) & "','" & SqlText(Sec41Amount) & "','" & SqlText(Sec41SectionNo) & "','" & SqlText(Sec41Description) & "','" & SqlText(Sec41Computation) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If

                            ' The JSON key Type is written to the column TType.
                            ourList = Form3cdCA.SelectToken("Form3cdIncExpPriorPlAcc")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    PL_Type = ourList(Idx).SelectToken("Type")
                                    IncExpParticulars = ourList(Idx).SelectToken("Particulars")
                                    IncExpAmount = ourList(Idx).SelectToken("Amount")
                                    IncExpPriorYear = ourList(Idx).SelectToken("PriorYear")
                                    Cmd1.CommandText = "Insert Into Form3cdIncExpPriorPlAcc (TType,Particulars,Amount,PriorYear) values ('" & SqlText(PL_Type) & "','" & SqlText(IncExpParticulars) & "','" & SqlText(IncExpAmount) & "','" & SqlText(IncExpPriorYear) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next

                            End If
                            ' ConcernType comes from each element's nested
                            ' Form3cdTradeRawProdDetPK object; every other value is read from the
                            ' element itself.
                            ourList = Form3cdCA.SelectToken("Form3cdTradeRawProdDet")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    ConcernType = ourList(Idx)("Form3cdTradeRawProdDetPK").SelectToken("ConcernType")
                                    ItmName = ourList(Idx).SelectToken("ItemName")
                                    unit = ourList(Idx).SelectToken("Unit")
                                    openStock = ourList(Idx).SelectToken("OpeningStock")
                                    PurchaseQty = ourList(Idx).SelectToken("PurchasePy")
                                    SaleQty = ourList(Idx).SelectToken("SalesDurPy")
                                    CloseStock = ourList(Idx).SelectToken("ClosingStock")
                                    shortsExcess = ourList(Idx).SelectToken("ShortageExcess")

                                    ConsumptionManufacCA = ourList(Idx).SelectToken("ConsumptionManufacPy")
                                    YieldCA = ourList(Idx).SelectToken("FinishedProdYield")
                                    PercentYieldCA = ourList(Idx).SelectToken("PercentageYield")

                                    ' Idx and idx are one variable, because Visual Basic names
                                    ' ignore case. The loop position therefore links each
                                    ' Form3cdTradeRawProdDetPK row to its Form3cdTradeRawProdDet
                                    ' row: the third element writes id 2 into both tables.
                                    Cmd1.CommandText = "Insert Into Form3cdTradeRawProdDetPK (ConcernType,Form3cdTradeRawProdDet_Id) values ('" & SqlText(ConcernType) & "','" & idx & "')"
                                    Cmd1.ExecuteNonQuery()
                                    Cmd1.CommandText = "Insert Into Form3cdTradeRawProdDet (Form3cdTradeRawProdDet_Id,ItemName,Unit,OpeningStock,PurchasePy,SalesDurPy,ClosingStock,ShortageExcess,ConsumptionManufacPy,FinishedProdYield,PercentageYield) values ('" & idx & "','" & SqlText(ItmName) & "','" & SqlText(unit) & "','" & SqlText(openStock) & "','" & SqlText(PurchaseQty) & "','" & SqlText(SaleQty) & "','" & SqlText(CloseStock) & "','" & SqlText(shortsExcess) & "','" & SqlText(ConsumptionManufacCA) & "','" & SqlText(YieldCA) & "','" & SqlText(PercentYieldCA) & "')"
                                    Cmd1.ExecuteNonQuery()
                                Next
                            End If

                            ourList = Form3cdCA.SelectToken("Form3cdEmpPfSuperann")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    NatureOfFundCA = ourList(Idx).SelectToken("NatureOfFund")
                                    AmountCA = ourList(Idx).SelectToken("Amount")
                                    ' The code expects DueDate and ActualDate as yyyy-mm-dd. Mid
                                    ' takes characters 9-10, 6-7 and 1-4 to store each as
                                    ' dd-mm-yyyy text.
                                    DueDateCA = Mid(ourList(Idx).SelectToken("DueDate"), 9, 2) & "-" & Mid(ourList(Idx).SelectToken("DueDate"), 6, 2) & "-" & Mid(ourList(Idx).SelectToken("DueDate"), 1, 4)
                                    ActAmountCA = ourList(Idx).SelectToken("ActualAmount")
                                    ActDateCA = Mid(ourList(Idx).SelectToken("ActualDate"), 9, 2) & "-" & Mid(ourList(Idx).SelectToken("ActualDate"), 6, 2) & "-" & Mid(ourList(Idx).SelectToken("ActualDate"), 1, 4)

                                    ' An element is stored only when CDate puts its due date
                                    ' strictly before its actual date, so equal dates or an
                                    ' earlier actual date leave it out. A value CDate cannot read
                                    ' throws and ends the import.
                                    If CDate(ourList(Idx).SelectToken("DueDate")) < CDate(ourList(Idx).SelectToken("ActualDate")) Then
                                        Cmd1.CommandText = "Insert Into Form3cdEmpPfSuperann (NatureOfFund,Amount,DueDate,ActualAmount,ActualDate) values ('" & SqlText(NatureOfFundCA) & "','" & SqlText(AmountCA) & "','" & SqlText(DueDateCA) & "','" & SqlText(ActAmountCA) & "','" & SqlText(ActDateCA) & "')"

                                        Cmd1.ExecuteNonQuery()
                                    End If

                                Next
                            End If

                            ' LiabilityType, Section, Description and Amount are stored as text,
                            ' one row per element.
                            ourList = Form3cdCA.SelectToken("Form3cdUnpaidStrySec43b")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    Section43bLibType = ourList(Idx).SelectToken("LiabilityType")
                                    Section43bSectionNo = ourList(Idx).SelectToken("Section")
                                    Section43bDescription = ourList(Idx).SelectToken("Description")
                                    Section43bAmount = ourList(Idx).SelectToken("Amount")
                                    Cmd1.CommandText = "Insert Into Form3cdUnpaidStrySec43b (LiabilityType,Section,Description,Amount) values ('" & SqlText(Section43bLibType) & "','" & SqlText(Section43bSectionNo) & "','" & SqlText(Section43bDescription) & "','" & SqlText(Section43bAmount) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                            ' Filled exactly like the block above, but from the
                            ' Form3cdUnpaidStrySec43b3 array and into its own table.
                            ourList = Form3cdCA.SelectToken("Form3cdUnpaidStrySec43b3")
                            If IsNothing(ourList) = False Then
                                For Idx = 0 To ourList.Count - 1
                                    Section43bLibType3 = ourList(Idx).SelectToken("LiabilityType")
                                    Section43bSectionNo3 = ourList(Idx).SelectToken("Section")
                                    Section43bDescription3 = ourList(Idx).SelectToken("Description")
                                    Section43bAmount3 = ourList(Idx).SelectToken("Amount")
                                    Cmd1.CommandText = "Insert Into Form3cdUnpaidStrySec43b3 (LiabilityType,Section,Description,Amount) values ('" & SqlText(Section43bLibType3) & "','" & SqlText(Section43bSectionNo3) & "','" & SqlText(Section43bDescription3) & "','" & SqlText(Section43bAmount3) & "')"
                                    Cmd1.ExecuteNonQuery()

                                Next
                            End If

                        Else

                            ' With no form object found, the root-level error.message becomes the
                            ' return value. If there is no error object either, the dereference of
                            ' Nothing throws and the Catch returns that text. Either way the GoTo
                            ' skips WriteFile.
                            Dim PanInfo As JObject = AcnutPO.SelectToken("error")
                            Dim RetMsg As String
                            RetMsg = PanInfo.SelectToken("message")

                            Form3CDReadiJsonDetail = RetMsg
                            GoTo GG1
                        End If
                    Catch ex As Exception
                        ' Any exception while parsing, clearing or inserting lands here. Rows
                        ' already inserted stay in the tables, and the message becomes the return
                        ' value.
                        Form3CDReadiJsonDetail = ex.Message
                        GoTo GG1
                    End Try
                End If


            Next

        End If
        ' Reached after a successful import or an empty input file; writes the grid to the output
        ' text file.
        Call WriteFile()
GG1:

    End Function

    ''' <summary>
    ''' Clearing CD.FileName first means TxtPath is updated only when ShowDialog leaves a new,
    ''' non-empty FileName behind; otherwise the previous path stays.
    ''' </summary>
    Private Sub CmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowse.Click

        CD.FileName = ""
        CD.ShowDialog()
        If CD.FileName <> "" Then
            TxtPath.Text = CD.FileName
        End If
    End Sub

    ''' <summary>
    ''' Empties the listed tables through its own command on CnnTemp, then End stops the whole
    ''' application at once, so no further form events or cleanup run.
    ''' </summary>
    Private Sub CmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBack.Click
        Dim Cmd As New Odbc.OdbcCommand
        Cmd.Connection = CnnTemp

        Cmd.CommandText = "Delete from Form3cdFlags"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdChngMethAccValPK"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdTradeRawProdDet"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdTradeRawProdDetPK"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdIncExpPriorPlAcc"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdProfGainsTaxSec41"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdProfGainsTax"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdExpOth"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdDebPLExpnditure"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdEmpBonusComm"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdDrawbackRefundetc"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdAmtNotCreditPk"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdChngMethAccValPK"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from MethodValCS"
        Cmd.ExecuteNonQuery()

        Cmd.CommandText = "Delete from Form3cdAmtNotCredit"
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "Delete from Form3cdInadm"
        Cmd.ExecuteNonQuery()
        End
    End Sub
    ''' <summary>
    ''' Writes column 1 of every DGV1 row, one line each, to StartupPath\&lt;TempFileNm&gt;.txt.
    ''' With TempFileNm "Test" the file is Test.txt beside the executable.
    ''' </summary>
    Sub WriteFile()

        Dim fFileName As String
        Dim fFile As Object
        Dim fs As Object
        Dim I As Integer
        fFileName = Application.StartupPath & "\" & TempFileNm & ".txt"
        ' An existing file is deleted first so the new one starts empty. CreateTextFile then makes
        ' it through the Scripting.FileSystemObject COM object.
        If ReportFileStatus(fFileName) = 1 Then
            Kill(Application.StartupPath & "\" & TempFileNm & ".txt")
        End If

        fs = CreateObject("scripting.filesystemobject")
        fFile = fs.CreateTextFile(Application.StartupPath & "\" & TempFileNm & ".txt")
        ' A grid with no rows produces an empty file.
        For I = 0 To DGV1.Rows.Count - 1
            Dim a As String = ""
            a = DGV1.Rows(I).Cells(1).Value
            fFile.WriteLine(a)

        Next I

        fFile.close
    End Sub
    ''' <summary>
    ''' Returns 1 when FileSystemObject.FileExists finds a file at the path and 0 otherwise. The
    ''' result is typed Object, and WriteFile compares it to 1.
    ''' </summary>
    Public Function ReportFileStatus(ByVal filespec)
        Dim fs As Object
        Dim fStatus As Object
        fs = CreateObject("Scripting.FileSystemObject")
        If (fs.FileExists(filespec)) Then
            fStatus = 1
        Else
            fStatus = 0
        End If

        ReportFileStatus = fStatus

    End Function
    ''' <summary>
    ''' Builds eight columns and hides all but column 1 by giving them the least width (5). Column 1 takes
    ''' the rest of the grid less 5 pixels, so text wraps within the visible width.
    ''' </summary>
    Public Sub Fill_DGV1()
        ' Clearing rows and columns first lets this run repeatedly, at load and at the start of
        ' every import, without piling up columns.
        DGV1.Rows.Clear()
        DGV1.Columns.Clear()
        DGV1.Columns.Add("Name", "Field0")
        DGV1.Columns.Add("Field1", "Field1")
        DGV1.Columns.Add("Field2", "Field2")
        DGV1.Columns.Add("Field3", "Field3")
        DGV1.Columns.Add("Field4", "Field4")
        DGV1.Columns.Add("Field5", "Field5")
        DGV1.Columns.Add("Field6", "Field6")
        DGV1.Columns.Add("Field7", "Field7")
        DGV1.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSkyBlue

        ' The least width a column takes (5) keeps these columns out of view while the grid keeps eight columns.
        DGV1.Columns(0).Width = 5
        DGV1.Columns(2).Width = 5
        DGV1.Columns(3).Width = 5
        DGV1.Columns(4).Width = 5
        DGV1.Columns(5).Width = 5
        DGV1.Columns(6).Width = 5
        DGV1.Columns(7).Width = 5
        ' For example, a grid 600 pixels wide gives column 1 a width of 600 - 7 × 5 - 5 = 560
        ' pixels.
        DGV1.Columns(1).Width = DGV1.Width - DGV1.Columns(0).Width - DGV1.Columns(2).Width - _
                DGV1.Columns(3).Width - DGV1.Columns(4).Width - _
                DGV1.Columns(5).Width - DGV1.Columns(6).Width - DGV1.Columns(7).Width - 5

        ' Rows grow to fit wrapped text. The blank new-row line is switched off so Rows.Count, and
        ' with it WriteFile, covers only real rows.
        DGV1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DGV1.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
        DGV1.AllowUserToAddRows = False
        ' Column 0 is made read-only; the other columns keep the grid's default editing.
        DGV1.Columns(0).ReadOnly = True
    End Sub
    Public Sub FillData_DGV1()

    End Sub

    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    ''' <summary>
    ''' Opens CnnTemp before anything uses it. ClsDBA.MDB_Connection is tried first. If it throws,
    ''' CnnTemp gets a DSN-less Access ODBC string for Data\TempXML.mdb and is opened, and a failure
    ''' there is not caught.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Obj As New ClsDBA
            Obj.MDB_Connection()
        Catch ex As Exception
            CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\Data\TempXML.mdb;" & _
                              "DefaultDir=" & Application.StartupPath & ";" & _
                              "Driver={Microsoft Access Driver (*.mdb, *.accdb)};" & _
                              "DriverId=25;" & _
                              "FIL=MS Access;" & _
                              "FILEDSN=" & Application.StartupPath & "\Temp.dsn;" & _
                              "MaxBufferSize=2048;" & _
                              "MaxScanRows=8;" & _
                              "PageTimeout=5;" & _
                              "SafeTransactions=0;" & _
                              "Threads=3;" & _
                              "UID=admin;" & _
                              "UserCommitSync=Yes;"
            CnnTemp.Open()

        End Try
        ' Command-line mode: argument 0 is the JSON path and argument 1 the output base name, and
        ' both are required because CommandLineArgs(1) is indexed directly. The form is hidden,
        ' the import runs, and End terminates the process, so the window never appears. For
        ' example, "app in.json out" reads in.json and writes out.txt in the startup folder.
        If My.Application.CommandLineArgs.Count > 0 Then
            TxtPath.Text = My.Application.CommandLineArgs(0)
            TempFileNm = (My.Application.CommandLineArgs(1))
            Me.Visible = False
            Form3CDReadiJsonDetail(TxtPath.Text)
            End
        Else
            ' Interactive runs therefore always write Test.txt in the startup folder.
            TempFileNm = "Test"
        End If
        Fill_DGV1()
    End Sub

    ''' <summary>
    ''' Imports the file named in TxtPath, then ends the application right away whether the import
    ''' succeeded or returned an error message; the returned text is never shown.
    ''' </summary>
    Private Sub CmdRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRead.Click
        Form3CDReadiJsonDetail(TxtPath.Text)
        End
    End Sub
End Class
