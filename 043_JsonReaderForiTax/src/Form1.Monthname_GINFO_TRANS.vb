' Provides two helpers on the form: one turns a month number into its three-letter English
' abbreviation, and the other replaces NULL columns with empty strings or zeros for a single
' record. The cleanup routine sends three separate UPDATE statements through ModMain.ExecuteSQL,
' against GINFO_TRANS, GInfo_mast and ass_info. Each statement selects rows whose Code equals the
' form-level GlCode and passes dBalance as the second argument. Neither method sets GlCode or
' dBalance, so the caller must assign them first. No statement reads what another writes, so the
' three updates could run in any order.
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps 1 to 12 onto "Jan" through "Dec" by exact comparison. The parameter is a Double, so 3.0
    ''' yields "Mar". Any value that matches no case, such as 0, 13 or 3.5, leaves the return
    ''' variable unassigned, and the function then returns Nothing rather than raising an error.
    ''' </summary>
    Function Monthname(ByVal MTH As Double) As String
        ' The integer case labels are compared numerically with the Double, so only whole values
        ' from 1 to 12 select a branch. There is no rounding, so 2.999 does not match 3.
        Select Case MTH
            Case 1
                Monthname = "Jan"
            Case 2
                Monthname = "Feb"
            Case 3
                Monthname = "Mar"
            Case 4
                Monthname = "Apr"
            Case 5
                Monthname = "May"
            Case 6
                Monthname = "Jun"
            Case 7
                Monthname = "Jul"
            Case 8
                Monthname = "Aug"
            Case 9
                Monthname = "Sep"
            Case 10
                Monthname = "Oct"
            Case 11
                Monthname = "Nov"
            Case 12
                Monthname = "Dec"
        End Select
    End Function

    ''' <summary>
    ''' Fills NULL columns of the record identified by GlCode with type-appropriate defaults. Text
    ''' columns get '' and numeric columns get 0. ISNULL keeps any value that is already present, so
    ''' only NULL cells change, and running the routine a second time leaves the rows exactly as the
    ''' first run left them. Rows for other codes are never touched, and a code that matches no row
    ''' simply updates nothing.
    ''' </summary>
    Sub Update_GINFO_TRANS()
        ' Builds one UPDATE for GINFO_TRANS by concatenating column assignments. The fragments
        ' that contain only a space just separate groups of assignments and add nothing to the
        ' SQL. Replace doubles each apostrophe in GlCode before it is embedded in the quoted
        ' literal. For example, GlCode "A'1" becomes Where Code='A''1', so the string still closes
        ' where intended. Numeric fields such as benefit_per, Increase_cash, veh_year and the firm
        ' amounts default to 0, while the address, name and PAN fields default to ''. Adding a
        ' column means appending one "col=Isnull(col,default) , " fragment before the final PIN
        ' assignment. That assignment is the only one without a trailing comma, so it must stay
        ' directly before the Where clause.
        ModMain.ExecuteSQL("Update GINFO_TRANS Set " &
                           "bank1=Isnull(bank1,'') , " &
                           "bank1_add=Isnull(bank1_add,''), " &
                           "branch_code=Isnull(branch_code,''), " &
                           "sub_add=Isnull(sub_add,'') , " &
                           "PE_add=Isnull(PE_add,'') , " &
                           "MD_add=Isnull(MD_add,'') , " &
                           " " &
                           "Acc_no=isnull(Acc_no,''), " &
                           "benefit_add=Isnull(benefit_add,'') , " &
                           "busi_descr=Isnull(busi_descr,'') , " &
                           "Person_add=Isnull(Person_add,'') , " &
                           " " &
                           "Credit_card=Isnull(Credit_card,'') , " &
                           " " &
                           "Issuedby=isnull(Issuedby,'') ,  " &
                           "sub_comp=isnull(sub_comp,'' ),  " &
                           "sub_pan=Isnull(sub_pan,'') ,  " &
                           "hold_comp=Isnull(hold_comp,'') ,  " &
                           "hold_pan=Isnull(hold_pan,'' ) ,  " &
                           "MD_name=isnull(MD_name,'') ,  " &
                           "MD_designation=Isnull(MD_designation,''),  " &
                           "MD_pan=Isnull(MD_pan,'') ,  " &
                           "benefit_name=Isnull(benefit_name,'') ,  " &
                           "benefit_pan=Isnull(benefit_pan,'') ,  " &
                           "benefit_per=Isnull(benefit_per,0) , " &
                           " " &
                           "Increase_bank=Isnull(Increase_bank,''),  " &
                           "Increase_branch=Isnull(Increase_branch,''),  " &
                           "Increase_cash=Isnull(Increase_cash,0) ,  " &
                           "Increase_add_limit=Isnull(Increase_add_limit,0) ,  " &
                           "busi_code=Isnull(busi_code,'') ,  " &
                           "Person_name=Isnull(Person_name,'' ) ,  " &
                           "Person_PAN=Isnull(Person_PAN,'') ,  " &
                           "Status=Isnull(Status,'') ,  " &
                           "property=Isnull(property,'') ,  " &
                           "prop_amt=Isnull(prop_amt,0) ,  " &
                           "prop_source=Isnull(prop_source,''),  " &
                           "asset=Isnull(asset,'') ,  " &
                           "ass_amt=Isnull(ass_amt,0) ,  " &
                           "ass_source=Isnull(ass_source,'') ,  " &
                           "child=Isnull(child,'') ,  " &
                           "child_inst=Isnull(child_inst,'') ,  " &
                           "child_exp=Isnull(child_exp,0) ,  " &
                           "veh_owner=Isnull(veh_owner,'') ,  " &
                           "veh_model=Isnull(veh_model,''),  " &
                           "veh_year=Isnull(veh_year,0) ,  " &
                           "oth_exp=Isnull(oth_exp,'') ,  " &
                           "oth_amt=Isnull(oth_amt,0) ,  " &
                           "oth_source=Isnull(oth_source,'') ,  " &
                           "firm_name=Isnull(firm_name,'') ,  " &
                           "firm_profit=Isnull(firm_profit,0),  " &
                           "firm_int=Isnull(firm_int,0) ,  " &
                           "firm_salary=Isnull(firm_salary,0) ,  " &
                           "firm_comm=Isnull(firm_comm,0) ,  " &
                           "claim_inc=Isnull(claim_inc,'') ,  " &
                           "claim_amt=Isnull(claim_amt,0) ,  " &
                           "claim_reason=Isnull(claim_reason,'') ,  " &
                           "foreign_name=Isnull(foreign_name,'') ,  " &
                           "foreign_relation=Isnull(foreign_relation,'') ,  " &
                           "foreign_passport=Isnull(foreign_passport,'') ,  " &
                           "foreign_country=Isnull(foreign_country,'') ,  " &
                           "foreign_duration=Isnull(foreign_duration,'') ,  " &
                           "foreign_exp=Isnull(foreign_exp,0) ,  " &
                           "MICR=Isnull(MICR,''),  " &
                           "TYPEACC=Isnull(TYPEACC,'') ,  " &
                           "ECS=Isnull(ECS,'') ,  " &
                           " " &
                           "Free1=Isnull(Free1,'') ,  " &
                           "City=Isnull(City,'') ,  " &
                           "State=Isnull(State,'') ,  " &
                           "PIN=Isnull(PIN,'')  Where Code='" & Replace(GlCode, "'", "''") & "'", dBalance)
        ' Applies the same NULL-to-default pattern to GInfo_mast, keyed on the same escaped
        ' GlCode. The defaults follow each column's kind: Country1 and TXTN1 to TXTN4 receive 0,
        ' Country11 and the Hold_ address fields receive '', and the paired Capital_*_preceding
        ' and Capital_*_previous amounts all receive 0. As in the previous statement, the last
        ' assignment (Hold_State) carries no comma, and it must stay that way or the statement
        ' will not parse.
        ModMain.ExecuteSQL("Update GInfo_mast Set " &
                          "Sno=Isnull(Sno,0) ,  " &
                          "Type=Isnull(Type,'') ,  " &
                          "Status=Isnull(Status,'') ,  " &
                          "Comp_old=Isnull(Comp_old,'') ,  " &
                          "Country=Isnull(Country,'') ,  " &
                          "Income_house=Isnull(Income_house,0) ,  " &
                          "amal_comp1=Isnull(amal_comp1,'') ,  " &
                          "amal_comp2=Isnull(amal_comp2,'') ,  " &
                          "result_comp=Isnull(result_comp,'') ,  " &
                          "demerge_comp=Isnull(demerge_comp,'') ,  " &
                          "Equity=Isnull(Equity,0) ,  " &
                          "Pre_share=Isnull(Pre_share,0) ,  " &
                          "Instrument=Isnull(Instrument,0) ,  " &
                          "Bond=Isnull(Bond,0) ,  " &
                          "Debenture=Isnull(Debenture,0) ,  " &
                          "Sec_loan=Isnull(Sec_loan,0) ,  " &
                          "Unsec_loan=Isnull(Unsec_loan,0) ,  " &
                          "Ext_comm_borrow=Isnull(Ext_comm_borrow,0) ,  " &
                          "term_financial=Isnull(term_financial,0) ,  " &
                          "term_sch_bank=Isnull(term_sch_bank,0) ,  " &
                          "Sale_instrument=Isnull(Sale_instrument,0) ,  " &
                          "Div_received=Isnull(Div_received,0) ,  " &
                          "Increase_per_fund=Isnull(Increase_per_fund,0) ,  " &
                          "Increase_per_sale=Isnull(Increase_per_sale,0) ,  " &
                          "Capital_land_previous=Isnull(Capital_land_previous,0) ,  " &
                          "Capital_land_preceding=Isnull(Capital_land_preceding,0) ,  " &
                          "Capital_buil_preceding=Isnull(Capital_buil_preceding,0) ,  " &
                          "Capital_buil_previous=Isnull(Capital_buil_previous,0) ,  " &
                          "Capital_plant_preceding=Isnull(Capital_plant_preceding,0) ,  " &
                          "Capital_plant_previous=Isnull(Capital_plant_previous,0) ,  " &
                          "Capital_Secure_preceding=Isnull(Capital_Secure_preceding,0) ,  " &
                          "Capital_secure_previous=Isnull(Capital_secure_previous,0) ,  " &
                          "Capital_other_preceding=Isnull(Capital_other_preceding,0) ,  " &
                          "Capital_other_previous=Isnull(Capital_other_previous,0) ,  " &
                          "Capital_any_preceding=Isnull(Capital_any_preceding,0) ,  " &
                          "Capital_any_previous=Isnull(Capital_any_previous,0) ,  " &
                          "Capital_anycapital_preceding=Isnull(Capital_anycapital_preceding,0) ,  " &
                          "Capital_anycapital_previous=Isnull(Capital_anycapital_previous,0) ,  " &
                          "Total_sale=Isnull(Total_sale,0) ,  " &
                          "gross_profit=Isnull(gross_profit,0) ,  " &
                          "hold_comp=Isnull(hold_comp,'') ,  " &
                          "hold_add=Isnull(hold_add,'') ,  " &
                          "hold_pan=Isnull(hold_pan,'') ,  " &
                          "Country1=Isnull(Country1,0) ,  " &
                          "Country11=Isnull(Country11,'') ,  " &
                          "TXTN1=Isnull(TXTN1,0) ,  " &
                          "TXTN2=Isnull(TXTN2,0) ,  " &
                          "TXTN3=Isnull(TXTN3,0) ,  " &
                          "TXTN4=Isnull(TXTN4,0) ,  " &
                          "Hold_City=Isnull(Hold_City,'') ,  " &
                          "Hold_State=Isnull(Hold_State,'')   Where Code='" & Replace(GlCode, "'", "''") & "'", dBalance)
        ' Finishes with ass_info, where every listed column is given an empty-string default,
        ' including repdate1 and the A_ fields. The Where clause escapes GlCode the same way as
        ' the earlier two statements. Any new key column added to one of these three statements
        ' should be escaped the same way, so that all three filters stay consistent and an
        ' apostrophe in a code cannot break one of them.
        ModMain.ExecuteSQL("Update ass_info Set " &
                           "ch_ward=Isnull(ch_ward,'' ) ,  " &
                           "ret_us=Isnull(ret_us,'') ,  " &
                           "met_text=Isnull(met_text,'') ,  " &
                           "met_stock=Isnull(met_stock,'') ,  " &
                           "met_stock_text=Isnull(met_stock_text,'') ,  " &
                           "audit_rec=Isnull(audit_rec,'') ,  " &
                           "repdate1=Isnull(repdate1,'') ,  " &
                           "A_Name=Isnull(A_Name,'') ,  " &
                           "A_Memno=Isnull(A_Memno,'') ,  " &
                           "A_Firm=Isnull(A_Firm,'') ,  " &
                           "A_PAN=Isnull(A_PAN,'')  Where Code='" & Replace(GlCode, "'", "''") & "'", dBalance)
    End Sub

End Class
