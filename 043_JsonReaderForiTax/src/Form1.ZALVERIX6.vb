Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports a ZALVERIX6, 4, 3, 2 or 1 return (FITR holds the form object) through the schedule
    ''' readers that take those forms' keys, in XML5's order; a schedule the form lacks is skipped
    ''' by its reader.
    ''' </summary>
    Public Sub ZALVERIX6()
        Schedule_PARTA_PL()
        Schedule_PARTA_OI()
        XMLHouse4()
        Schedule_PartA_GEN2_NatureOfBuss()
        Schedule_PartB_TTI()
        Schedule_PartA_GEN2_CashReceipt44AB()
        Schedule_PPartA_GEN1_SeventhProviso()
        Schedule_TCS()
        XMLSchBP4_ScheduleBP()
        XMLSection80c()
        NewXML4_5_6()
        XMLSalary1_2_3_4()
        XML6_1()
        Schedule_MATc()
        Schedule_CFL()
        Schedule_UD()
        Schedule_DPM()
        Schedule_112A()
        Update_GINFO_TRANS()
    End Sub
End Class
