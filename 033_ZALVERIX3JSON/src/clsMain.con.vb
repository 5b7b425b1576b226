Option Strict Off
Option Explicit On

' The pieces shared with 035 (clsMain.ScheduleS_CFL_2008.vb, 035_RENTEREN/src/clsMain.ScheduleS_HP.vb) name the connection
' `con`: here that is Connection2.
Partial Public Class clsMain

    Private ReadOnly Property con As ADODB.Connection
        Get
            Return Connection2
        End Get
    End Property

End Class
