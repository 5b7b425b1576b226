' Copies one fringe-benefit record from the ret_fbt table into a tree of DataTables inside a
' DataSet supplied by the caller, but only for years whose first four characters parse to 2009 or
' less. ScheduleFB_Details finds the row whose code column matches Glcode over the shared
' connection con and writes the totals into a single ScheduleFB row. It then adds one category row
' per expense heading, and each category row points at its parent through a fixed numeric Id. Each
' pair of expenditure amount and benefit value goes into the shared SchedFBAmtFBVal table, with
' only the Id column of its own category filled in. The DataSet must already hold tables with
' every name used here. The method only adds rows, so it should run once per DataSet.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.SqlClient
Partial Public Class clsMain

    ''' <summary>
    ''' The method only adds rows to tables that das already holds and never assigns das itself, so
    ''' ByRef leaves the caller's reference unchanged. Option Strict Off lets the late-bound
    ''' Fields(...).Value and the Object that IIf returns be stored in row columns without casts.
    ''' </summary>
    Public Sub ScheduleFB_Details(ByRef das As DataSet)
        ' There is one local per target table, and each is bound to the matching table inside das
        ' before any row is built. Running the method a second time on the same das adds a second
        ' set of rows that carry the same Ids.
        Dim ScheduleFB As DataTable
        Dim SchedFBAmtFBVal As DataTable
        Dim EmplSuperAnnFund As DataTable
        Dim Entertainmen As DataTable
        Dim Hospitality As DataTable
        Dim BusOthThan4bc As DataTable
        Dim BusOfHotel As DataTable
        Dim BusOfAircraft As DataTable
        Dim BusOfShip As DataTable
        Dim Conference As DataTable
        Dim SalesPromotion As DataTable
        Dim EmployeeWelfare As DataTable
        Dim Conveyance As DataTable
        Dim BusOthThan8bcd As DataTable
        Dim ConstructBus As DataTable
        Dim ManufactOrPharmaBus As DataTable
        Dim ManufactOrProdCompSoftware As DataTable
        Dim HotelBoardLodge As DataTable
        Dim BusOthThan9bcde As DataTable
        Dim AircraftBus As DataTable
        Dim ShipBus As DataTable
        Dim Repair As DataTable
        Dim DeprNoCarryPassGoodBus As DataTable
        Dim DeprCarryPassGoodBus As DataTable
        Dim MaintenAircraftDeprNoCaryPassGoodBus As DataTable
        Dim TelephoneNoLeasedLines As DataTable
        Dim MaintenAccomdateGuestHouseNoTrainPurpose As DataTable
        Dim FestivalCelebrations As DataTable
        Dim HealthClubSimilarFacility As DataTable
        Dim OthrClubFacility As DataTable
        Dim Gifts As DataTable
        Dim Scholarships As DataTable
        Dim TourTravelIncludForeign As DataTable
        Dim FreeOrConcTktForEmpl As DataTable
        ' The row variables are reused. rowSchedFBAmtFBVal in particular is reassigned for every
        ' amount pair. This works only because each row is passed to Rows.Add before the variable
        ' is pointed at a new row; if it were reassigned earlier, the previous row would be lost.
        Dim rowScheduleFB As DataRow
        Dim rowFreeOrConcTktForEmpl As DataRow
        Dim rowSchedFBAmtFBVal As DataRow
        Dim rowEmplSuperAnnFund As DataRow
        Dim rowEntertainment As DataRow
        Dim rowHospitality As DataRow
        Dim rowBusOthThan4bc As DataRow
        Dim rowBusOfHotel As DataRow
        Dim rowBusOfAircraft As DataRow
        Dim rowBusOfShip As DataRow
        Dim rowConference As DataRow
        Dim rowSalesPromotion As DataRow
        Dim rowEmployeeWelfare As DataRow
        Dim rowConveyance As DataRow
        Dim rowBusOthThan8bcd As DataRow
        Dim rowConstructBus As DataRow
        Dim rowManufactOrPharmaBus As DataRow
        Dim rowManufactOrProdCompSoftware As DataRow
        Dim rowHotelBoardLodge As DataRow
        Dim rowBusOthThan9bcde As DataRow
        Dim rowAircraftBus As DataRow
        Dim rowShipBus As DataRow
        Dim rowRepair As DataRow
        Dim rowDeprNoCarryPassGoodBus As DataRow
        Dim rowDeprCarryPassGoodBus As DataRow
        Dim rowMaintenAircraftDeprNoCaryPassGoodBus As DataRow
        Dim rowTelephoneNoLeasedLines As DataRow
        Dim rowMaintenAccomdateGuestHouseNoTrainPurpose As DataRow
        Dim rowFestivalCelebrations As DataRow
        Dim rowHealthClubSimilarFacility As DataRow
        Dim rowOthrClubFacility As DataRow
        Dim rowGifts As DataRow
        Dim rowScholarships As DataRow
        Dim rowTourTravelIncludForeign As DataRow
        ' The client-side cursor set below is what makes RecordCount return the real number of
        ' matching rows rather than -1.
        Dim RsScheduleFB As ADODB.Recordset
        ' Val of the first four characters of GlYear picks the branch. "2010-11" gives 2010, so
        ' the method does nothing. "2008-09" gives 2008, so the tables are filled. A value that
        ' does not start with digits gives 0, which also leads to filling.
        If Val(Mid(GlYear, 1, 4)) > 2009 Then
        Else
            ' Each New DataTable is replaced at once by the table taken from das, so rows go into
            ' the DataSet's own tables and not into detached ones. If das has no table of that
            ' name, das.Tables returns Nothing and the later NewRow call on that variable throws.
            ScheduleFB = New DataTable
            ScheduleFB = das.Tables("ScheduleFB")
            FreeOrConcTktForEmpl = New DataTable
            FreeOrConcTktForEmpl = das.Tables("FreeOrConcTktForEmpl")
            SchedFBAmtFBVal = New DataTable
            SchedFBAmtFBVal = das.Tables("SchedFBAmtFBVal")
            EmplSuperAnnFund = New DataTable
            EmplSuperAnnFund = das.Tables("EmplSuperAnnFund")
            Entertainmen = New DataTable
            ' The variable is spelled Entertainmen, but the table looked up is Entertainment.
            Entertainmen = das.Tables("Entertainment")
            Hospitality = New DataTable
            Hospitality = das.Tables("Hospitality")
            BusOthThan4bc = New DataTable
            ' BusOthThan4bc holds the table named BusOthThan4bcd, and the Id column filled later
            ' also uses the BusOthThan4bcd spelling.
            BusOthThan4bc = das.Tables("BusOthThan4bcd")
            BusOfHotel = New DataTable
            BusOfHotel = das.Tables("BusOfHotel")
            BusOfAircraft = New DataTable
            BusOfAircraft = das.Tables("BusOfAircraft")
            BusOfShip = New DataTable
            BusOfShip = das.Tables("BusOfShip")
            Conference = New DataTable
            Conference = das.Tables("Conference")
            SalesPromotion = New DataTable
            SalesPromotion = das.Tables("SalesPromotion")
            EmployeeWelfare = New DataTable
            EmployeeWelfare = das.Tables("EmployeeWelfare")
            Conveyance = New DataTable
            Conveyance = das.Tables("Conveyance")
            BusOthThan8bcd = New DataTable
            BusOthThan8bcd = das.Tables("BusOthThan8bcd")
            ConstructBus = New DataTable
            ConstructBus = das.Tables("ConstructBus")
            ManufactOrPharmaBus = New DataTable
            ManufactOrPharmaBus = das.Tables("ManufactOrPharmaBus")
            ManufactOrProdCompSoftware = New DataTable
            ManufactOrProdCompSoftware = das.Tables("ManufactOrProdCompSoftware")
            HotelBoardLodge = New DataTable
            HotelBoardLodge = das.Tables("HotelBoardLodge")
            BusOthThan9bcde = New DataTable
            BusOthThan9bcde = das.Tables("BusOthThan9bcde")
            AircraftBus = New DataTable
            AircraftBus = das.Tables("AircraftBus")
            ShipBus = New DataTable
            ShipBus = das.Tables("ShipBus")
            Repair = New DataTable
            Repair = das.Tables("Repair")
            DeprNoCarryPassGoodBus = New DataTable
            DeprNoCarryPassGoodBus = das.Tables("DeprNoCarryPassGoodBus")
            DeprCarryPassGoodBus = New DataTable
            DeprCarryPassGoodBus = das.Tables("DeprCarryPassGoodBus")
            MaintenAircraftDeprNoCaryPassGoodBus = New DataTable
            MaintenAircraftDeprNoCaryPassGoodBus = das.Tables("MaintenAircraftDeprNoCaryPassGoodBus")
            TelephoneNoLeasedLines = New DataTable
            TelephoneNoLeasedLines = das.Tables("TelephoneNoLeasedLines")
            MaintenAccomdateGuestHouseNoTrainPurpose = New DataTable
            MaintenAccomdateGuestHouseNoTrainPurpose = das.Tables("MaintenAccomdateGuestHouseNoTrainPurpose")
            FestivalCelebrations = New DataTable
            FestivalCelebrations = das.Tables("FestivalCelebrations")
            HealthClubSimilarFacility = New DataTable
            HealthClubSimilarFacility = das.Tables("HealthClubSimilarFacility")
            OthrClubFacility = New DataTable
            OthrClubFacility = das.Tables("OthrClubFacility")
            Gifts = New DataTable
            Gifts = das.Tables("Gifts")
            Scholarships = New DataTable
            Scholarships = das.Tables("Scholarships")
            TourTravelIncludForeign = New DataTable
            TourTravelIncludForeign = das.Tables("TourTravelIncludForeign")
            ' A static cursor on the client side reads the whole matching result at once. The
            ' later code only reads fields, even though optimistic locking is requested.
            RsScheduleFB = New ADODB.Recordset
            RsScheduleFB.CursorLocation = CursorLocationEnum.adUseClient
            ' Trim drops surrounding spaces from Glcode, and Replace doubles any single quote so
            ' that the value stays inside the SQL string literal. For a code of AB'C the clause
            ' becomes code = 'AB''C'. The connection con is taken from outside this method.
            RsScheduleFB.Open("select * from ret_fbt where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' If no row matches, no table receives any row. If several rows match, only the first
            ' is read.
            If RsScheduleFB.RecordCount > 0 Then
                RsScheduleFB.MoveFirst()
                rowScheduleFB = ScheduleFB.NewRow
                ' Each field is joined with an empty string before Val, so a Null column becomes
                ' an empty string and Val turns it into 0. A text value such as "12500" becomes
                ' 12500.
                rowScheduleFB("ValueOfFringeBenefit") = Val(RsScheduleFB.Fields("fig_8573").Value & "")
                ' The choice depends on num_8574 alone. When it reads 2, this column gets
                ' fig_8573; otherwise it gets 0. With num_8574 = 2 and fig_8573 = 40000, the
                ' column holds 40000. With num_8574 = 1, it holds 0.
                rowScheduleFB("ValueOfFBIf1OfSchFBIisNo") = IIf(Val(RsScheduleFB.Fields("num_8574").Value & "") = 2, Val(RsScheduleFB.Fields("fig_8573").Value & ""), 0)
                ' num_8575 drives this column and the next one as a pair. A value of 1 copies
                ' fig_8573 here and leaves the next column at 0. A value of 2 copies fig_8578 into
                ' the next column and leaves this one at 0. Any other value, including a Null read
                ' as 0, leaves both at 0.
                rowScheduleFB("ValueOfFBIf2OfSchFBIisYes") = IIf(Val(RsScheduleFB.Fields("num_8575").Value & "") = 1, Val(RsScheduleFB.Fields("fig_8573").Value & ""), 0)
                rowScheduleFB("ValueOfFBIf2OfSchFBIisNo") = IIf(Val(RsScheduleFB.Fields("num_8575").Value & "") = 2, Val(RsScheduleFB.Fields("fig_8578").Value & ""), 0)
                ' The total is always taken from fig_8578, whatever the flags above hold.
                rowScheduleFB("TotValueOfFB") = Val(RsScheduleFB.Fields("fig_8578").Value & "")

                ' Every first-level category row below stores 804 in its ScheduleFB_Id column, so
                ' this Id and those links must change together.
                rowScheduleFB("ScheduleFB_Id") = Val("804")
                ' Ties this schedule to the return row whose ZALVERIX5_Id is 1.
                rowScheduleFB("ZALVERIX5_Id") = Val("1")
                ' The parent row is added before any row that refers to it. Any relation the
                ' DataSet defines between these tables therefore finds its parent already present.
                ScheduleFB.Rows.Add(rowScheduleFB)

                ' A category row carries only its own Id and its parent's Id. Its figures live in
                ' a SchedFBAmtFBVal row that points back at the category.
                rowFreeOrConcTktForEmpl = FreeOrConcTktForEmpl.NewRow
                rowFreeOrConcTktForEmpl("FreeOrConcTktForEmpl_Id") = Val("805")
                rowFreeOrConcTktForEmpl("ScheduleFB_Id") = Val("804")
                FreeOrConcTktForEmpl.Rows.Add(rowFreeOrConcTktForEmpl)

                ' All categories share SchedFBAmtFBVal. Each row sets the two amounts and exactly
                ' one link column, here FreeOrConcTktForEmpl_Id = 805, and leaves the other link
                ' columns at their defaults. A fig_ column feeds AmtOrValueOfExpenditure, and the
                ' same name with _a appended feeds ValueOfFB.
                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8551").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8551_a").Value & "")
                rowSchedFBAmtFBVal("FreeOrConcTktForEmpl_Id") = Val("805")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This category follows the same two-step pattern: first a category row linked to
                ' 804, then its amount row linked by 806.
                rowEmplSuperAnnFund = EmplSuperAnnFund.NewRow
                rowEmplSuperAnnFund("EmplSuperAnnFund_Id") = Val("806")
                rowEmplSuperAnnFund("ScheduleFB_Id") = Val("804")
                EmplSuperAnnFund.Rows.Add(rowEmplSuperAnnFund)

                ' Only EmplSuperAnnFund_Id is set on this row, which is what places these amounts
                ' under the 806 category and no other.
                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8552").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8552_a").Value & "")
                rowSchedFBAmtFBVal("EmplSuperAnnFund_Id") = Val("806")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Entertainment repeats the pattern with Id 807, with a category row first and its
                ' amount row second.
                rowEntertainment = Entertainmen.NewRow
                rowEntertainment("Entertainment_Id") = Val("807")
                rowEntertainment("ScheduleFB_Id") = Val("804")
                Entertainmen.Rows.Add(rowEntertainment)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8553").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8553_a").Value & "")
                rowSchedFBAmtFBVal("Entertainment_Id") = Val("807")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Hospitality (808) holds no amounts of its own. It is an intermediate level, and
                ' its four sub-categories each link to it through Hospitality_Id and carry their
                ' own amount row.
                rowHospitality = Hospitality.NewRow
                rowHospitality("Hospitality_Id") = Val("808")
                rowHospitality("ScheduleFB_Id") = Val("804")
                Hospitality.Rows.Add(rowHospitality)

                ' This is the first sub-category under 808. It links upward through
                ' Hospitality_Id, not ScheduleFB_Id.
                rowBusOthThan4bc = BusOthThan4bc.NewRow
                rowBusOthThan4bc("BusOthThan4bcd_Id") = Val("809")
                rowBusOthThan4bc("Hospitality_Id") = Val("808")
                BusOthThan4bc.Rows.Add(rowBusOthThan4bc)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8554").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8554_a").Value & "")
                rowSchedFBAmtFBVal("BusOthThan4bcd_Id") = Val("809")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' BusOfHotel uses Id 810. Conference below uses 810 as well, but in a different
                ' table, so an Id only has to be unique within its own table and link column.
                rowBusOfHotel = BusOfHotel.NewRow
                rowBusOfHotel("BusOfHotel_Id") = Val("810")
                rowBusOfHotel("Hospitality_Id") = Val("808")
                BusOfHotel.Rows.Add(rowBusOfHotel)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8554h").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8554h_a").Value & "")
                rowSchedFBAmtFBVal("BusOfHotel_Id") = Val("810")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' The Ids are not in running order. The aircraft and ship sub-categories use 830
                ' and 831, while the next top-level category goes back to the 810s.
                rowBusOfAircraft = BusOfAircraft.NewRow
                rowBusOfAircraft("BusOfAircraft_Id") = Val("830")
                rowBusOfAircraft("Hospitality_Id") = Val("808")
                BusOfAircraft.Rows.Add(rowBusOfAircraft)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8554a").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8554a_a").Value & "")
                rowSchedFBAmtFBVal("BusOfAircraft_Id") = Val("830")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This is the last sub-category under Hospitality. Its amounts come from the
                ' fig_8554s pair.
                rowBusOfShip = BusOfShip.NewRow
                rowBusOfShip("BusOfShip_Id") = Val("831")
                rowBusOfShip("Hospitality_Id") = Val("808")
                BusOfShip.Rows.Add(rowBusOfShip)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8554s").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8554s_a").Value & "")
                rowSchedFBAmtFBVal("BusOfShip_Id") = Val("831")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Conference is back at the top level, linked to 804. Its amount row finds it
                ' through Conference_Id = 810.
                rowConference = Conference.NewRow
                rowConference("Conference_Id") = Val("810")
                rowConference("ScheduleFB_Id") = Val("804")
                Conference.Rows.Add(rowConference)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8556").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8556_a").Value & "")
                rowSchedFBAmtFBVal("Conference_Id") = Val("810")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Sales promotion (811) is a top-level category with one amount row.
                rowSalesPromotion = SalesPromotion.NewRow
                rowSalesPromotion("SalesPromotion_Id") = Val("811")
                rowSalesPromotion("ScheduleFB_Id") = Val("804")
                SalesPromotion.Rows.Add(rowSalesPromotion)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8557").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8557_a").Value & "")
                rowSchedFBAmtFBVal("SalesPromotion_Id") = Val("811")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Employee welfare (812) is a top-level category with one amount row.
                rowEmployeeWelfare = EmployeeWelfare.NewRow
                rowEmployeeWelfare("EmployeeWelfare_Id") = Val("812")
                rowEmployeeWelfare("ScheduleFB_Id") = Val("804")
                EmployeeWelfare.Rows.Add(rowEmployeeWelfare)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8558").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8558_a").Value & "")
                rowSchedFBAmtFBVal("EmployeeWelfare_Id") = Val("812")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Conveyance (813) is another intermediate level with no amounts of its own. It is
                ' the parent of four sub-categories that link to it through Conveyance_Id.
                rowConveyance = Conveyance.NewRow
                rowConveyance("Conveyance_Id") = Val("813")
                rowConveyance("ScheduleFB_Id") = Val("804")
                Conveyance.Rows.Add(rowConveyance)

                rowBusOthThan8bcd = BusOthThan8bcd.NewRow
                rowBusOthThan8bcd("BusOthThan8bcd_Id") = Val("814")
                rowBusOthThan8bcd("Conveyance_Id") = Val("813")
                BusOthThan8bcd.Rows.Add(rowBusOthThan8bcd)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8559").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8559_a").Value & "")
                rowSchedFBAmtFBVal("BusOthThan8bcd_Id") = Val("814")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This is the second Conveyance sub-category. Its amounts come from the fig_8559c
                ' pair.
                rowConstructBus = ConstructBus.NewRow
                rowConstructBus("ConstructBus_Id") = Val("815")
                rowConstructBus("Conveyance_Id") = Val("813")
                ConstructBus.Rows.Add(rowConstructBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8559c").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8559c_a").Value & "")
                rowSchedFBAmtFBVal("ConstructBus_Id") = Val("815")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' ManufactOrPharmaBus gets its first row here, under Conveyance, with Id 816. A
                ' second row in the same table follows under HotelBoardLodge.
                rowManufactOrPharmaBus = ManufactOrPharmaBus.NewRow
                rowManufactOrPharmaBus("ManufactOrPharmaBus_Id") = Val("816")
                rowManufactOrPharmaBus("Conveyance_Id") = Val("813")
                ManufactOrPharmaBus.Rows.Add(rowManufactOrPharmaBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8559p").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8559p_a").Value & "")
                rowSchedFBAmtFBVal("ManufactOrPharmaBus_Id") = Val("816")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' ManufactOrProdCompSoftware likewise gets its first row here, under Conveyance,
                ' with Id 817.
                rowManufactOrProdCompSoftware = ManufactOrProdCompSoftware.NewRow
                rowManufactOrProdCompSoftware("ManufactOrProdCompSoftware_Id") = Val("817")
                rowManufactOrProdCompSoftware("Conveyance_Id") = Val("813")
                ManufactOrProdCompSoftware.Rows.Add(rowManufactOrProdCompSoftware)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8559s").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8559s_a").Value & "")
                rowSchedFBAmtFBVal("ManufactOrProdCompSoftware_Id") = Val("817")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' HotelBoardLodge (818) is the third intermediate level and the parent of five
                ' sub-categories, two of which live in tables already used under Conveyance.
                rowHotelBoardLodge = HotelBoardLodge.NewRow
                rowHotelBoardLodge("HotelBoardLodge_Id") = Val("818")
                rowHotelBoardLodge("ScheduleFB_Id") = Val("804")
                HotelBoardLodge.Rows.Add(rowHotelBoardLodge)

                ' This is the second row in ManufactOrPharmaBus. Id 8161 keeps it apart from the
                ' 816 row, and it links through HotelBoardLodge_Id instead of Conveyance_Id. Its
                ' amount row must therefore use 8161 to land under this parent rather than under
                ' Conveyance.
                rowManufactOrPharmaBus = ManufactOrPharmaBus.NewRow
                rowManufactOrPharmaBus("ManufactOrPharmaBus_Id") = Val("8161")
                rowManufactOrPharmaBus("HotelBoardLodge_Id") = Val("818")
                ManufactOrPharmaBus.Rows.Add(rowManufactOrPharmaBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8561p").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8561p_a").Value & "")
                ' Linking by 8161 and not 816 is what separates the fig_8561p amounts from the
                ' fig_8559p amounts that share this table.
                rowSchedFBAmtFBVal("ManufactOrPharmaBus_Id") = Val("8161")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This is the second row in ManufactOrProdCompSoftware. Id 8171 distinguishes it
                ' from the 817 row that hangs under Conveyance.
                rowManufactOrProdCompSoftware = ManufactOrProdCompSoftware.NewRow
                rowManufactOrProdCompSoftware("ManufactOrProdCompSoftware_Id") = Val("8171")
                rowManufactOrProdCompSoftware("HotelBoardLodge_Id") = Val("818")
                ManufactOrProdCompSoftware.Rows.Add(rowManufactOrProdCompSoftware)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8561s").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8561s_a").Value & "")
                rowSchedFBAmtFBVal("ManufactOrProdCompSoftware_Id") = Val("8171")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This sub-category of HotelBoardLodge uses 819, and its amounts come from the
                ' plain fig_8561 pair.
                rowBusOthThan9bcde = BusOthThan9bcde.NewRow
                rowBusOthThan9bcde("BusOthThan9bcde_Id") = Val("819")
                rowBusOthThan9bcde("HotelBoardLodge_Id") = Val("818")
                BusOthThan9bcde.Rows.Add(rowBusOthThan9bcde)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8561").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8561_a").Value & "")
                rowSchedFBAmtFBVal("BusOthThan9bcde_Id") = Val("819")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' The aircraft sub-category under HotelBoardLodge uses 820 and reads the fig_8561a
                ' pair.
                rowAircraftBus = AircraftBus.NewRow
                rowAircraftBus("AircraftBus_Id") = Val("820")
                rowAircraftBus("HotelBoardLodge_Id") = Val("818")
                AircraftBus.Rows.Add(rowAircraftBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8561a").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8561a_a").Value & "")
                rowSchedFBAmtFBVal("AircraftBus_Id") = Val("820")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' The ship sub-category under HotelBoardLodge uses 821 and reads the fig_8561sh
                ' pair.
                rowShipBus = ShipBus.NewRow
                rowShipBus("ShipBus_Id") = Val("821")
                rowShipBus("HotelBoardLodge_Id") = Val("818")
                ShipBus.Rows.Add(rowShipBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8561sh").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8561sh_a").Value & "")
                rowSchedFBAmtFBVal("ShipBus_Id") = Val("821")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Repair (822) is the last intermediate level. Its two depreciation sub-categories
                ' use Ids 833 and 834 and link to it through Repair_Id.
                rowRepair = Repair.NewRow
                rowRepair("Repair_Id") = Val("822")
                rowRepair("ScheduleFB_Id") = Val("804")
                Repair.Rows.Add(rowRepair)

                rowDeprNoCarryPassGoodBus = DeprNoCarryPassGoodBus.NewRow
                rowDeprNoCarryPassGoodBus("DeprNoCarryPassGoodBus_Id") = Val("833")
                rowDeprNoCarryPassGoodBus("Repair_Id") = Val("822")
                DeprNoCarryPassGoodBus.Rows.Add(rowDeprNoCarryPassGoodBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8563").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8563_a").Value & "")
                rowSchedFBAmtFBVal("DeprNoCarryPassGoodBus_Id") = Val("833")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This is the second Repair sub-category. Its amounts come from the fig_8564 pair.
                rowDeprCarryPassGoodBus = DeprCarryPassGoodBus.NewRow
                rowDeprCarryPassGoodBus("DeprCarryPassGoodBus_Id") = Val("834")
                rowDeprCarryPassGoodBus("Repair_Id") = Val("822")
                DeprCarryPassGoodBus.Rows.Add(rowDeprCarryPassGoodBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8564").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8564_a").Value & "")
                rowSchedFBAmtFBVal("DeprCarryPassGoodBus_Id") = Val("834")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' From here on, each category hangs directly off ScheduleFB again, with one
                ' category row and one amount row.
                rowMaintenAircraftDeprNoCaryPassGoodBus = MaintenAircraftDeprNoCaryPassGoodBus.NewRow
                rowMaintenAircraftDeprNoCaryPassGoodBus("MaintenAircraftDeprNoCaryPassGoodBus_Id") = Val("823")
                rowMaintenAircraftDeprNoCaryPassGoodBus("ScheduleFB_Id") = Val("804")
                MaintenAircraftDeprNoCaryPassGoodBus.Rows.Add(rowMaintenAircraftDeprNoCaryPassGoodBus)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8565").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8565_a").Value & "")
                rowSchedFBAmtFBVal("MaintenAircraftDeprNoCaryPassGoodBus_Id") = Val("823")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This category uses Id 824 and reads the fig_8566 pair.
                rowTelephoneNoLeasedLines = TelephoneNoLeasedLines.NewRow
                rowTelephoneNoLeasedLines("TelephoneNoLeasedLines_Id") = Val("824")
                rowTelephoneNoLeasedLines("ScheduleFB_Id") = Val("804")
                TelephoneNoLeasedLines.Rows.Add(rowTelephoneNoLeasedLines)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8566").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8566_a").Value & "")
                rowSchedFBAmtFBVal("TelephoneNoLeasedLines_Id") = Val("824")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This category uses Id 825 and reads the fig_8567 pair.
                rowMaintenAccomdateGuestHouseNoTrainPurpose = MaintenAccomdateGuestHouseNoTrainPurpose.NewRow
                rowMaintenAccomdateGuestHouseNoTrainPurpose("MaintenAccomdateGuestHouseNoTrainPurpose_Id") = Val("825")
                rowMaintenAccomdateGuestHouseNoTrainPurpose("ScheduleFB_Id") = Val("804")
                MaintenAccomdateGuestHouseNoTrainPurpose.Rows.Add(rowMaintenAccomdateGuestHouseNoTrainPurpose)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8567").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8567_a").Value & "")
                rowSchedFBAmtFBVal("MaintenAccomdateGuestHouseNoTrainPurpose_Id") = Val("825")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This category uses Id 826 and reads the fig_8568 pair.
                rowFestivalCelebrations = FestivalCelebrations.NewRow
                rowFestivalCelebrations("FestivalCelebrations_Id") = Val("826")
                rowFestivalCelebrations("ScheduleFB_Id") = Val("804")
                FestivalCelebrations.Rows.Add(rowFestivalCelebrations)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8568").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8568_a").Value & "")
                rowSchedFBAmtFBVal("FestivalCelebrations_Id") = Val("826")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' This category uses Id 827 and reads the fig_8569 pair.
                rowHealthClubSimilarFacility = HealthClubSimilarFacility.NewRow
                rowHealthClubSimilarFacility("HealthClubSimilarFacility_Id") = Val("827")
                rowHealthClubSimilarFacility("ScheduleFB_Id") = Val("804")
                HealthClubSimilarFacility.Rows.Add(rowHealthClubSimilarFacility)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8569").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8569_a").Value & "")
                rowSchedFBAmtFBVal("HealthClubSimilarFacility_Id") = Val("827")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' OthrClubFacility uses Id 829. No row in this method uses 828.
                rowOthrClubFacility = OthrClubFacility.NewRow
                rowOthrClubFacility("OthrClubFacility_Id") = Val("829")
                rowOthrClubFacility("ScheduleFB_Id") = Val("804")
                OthrClubFacility.Rows.Add(rowOthrClubFacility)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8570").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8570_a").Value & "")
                rowSchedFBAmtFBVal("OthrClubFacility_Id") = Val("829")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Gifts uses 835, continuing after the Repair sub-category Ids 833 and 834.
                rowGifts = Gifts.NewRow
                rowGifts("Gifts_Id") = Val("835")
                rowGifts("ScheduleFB_Id") = Val("804")
                Gifts.Rows.Add(rowGifts)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8571").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8571_a").Value & "")
                rowSchedFBAmtFBVal("Gifts_Id") = Val("835")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' Scholarships uses 836 and reads the fig_8572 pair.
                rowScholarships = Scholarships.NewRow
                rowScholarships("Scholarships_Id") = Val("836")
                rowScholarships("ScheduleFB_Id") = Val("804")
                Scholarships.Rows.Add(rowScholarships)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_8572").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_8572_a").Value & "")
                rowSchedFBAmtFBVal("Scholarships_Id") = Val("836")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

                ' TourTravelIncludForeign is the last category, with Id 837.
                rowTourTravelIncludForeign = TourTravelIncludForeign.NewRow
                rowTourTravelIncludForeign("TourTravelIncludForeign_Id") = Val("837")
                rowTourTravelIncludForeign("ScheduleFB_Id") = Val("804")
                TourTravelIncludForeign.Rows.Add(rowTourTravelIncludForeign)

                rowSchedFBAmtFBVal = SchedFBAmtFBVal.NewRow
                ' The last amount pair comes from fig_new1 and fig_new1_a rather than from a
                ' numbered column, so those two columns must exist in ret_fbt.
                rowSchedFBAmtFBVal("AmtOrValueOfExpenditure") = Val(RsScheduleFB.Fields("fig_new1").Value & "")
                rowSchedFBAmtFBVal("ValueOfFB") = Val(RsScheduleFB.Fields("fig_new1_a").Value & "")
                rowSchedFBAmtFBVal("TourTravelIncludForeign_Id") = Val("837")
                SchedFBAmtFBVal.Rows.Add(rowSchedFBAmtFBVal)

            End If

            ' Close runs whether or not a row was found, because the recordset is opened on every
            ' pass through this branch. Setting the variable to Nothing then drops its reference
            ' to the ADO object.
            RsScheduleFB.Close()
            RsScheduleFB = Nothing
        End If

    End Sub

End Class
