''' <summary>
''' Shows a tile that is done when Quittiert is true and opens its ID in Alarmierungsmanagement.
''' </summary>
Public Class SpAlarmItemViewModel
    Inherits SpFlagItemViewModel

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView, "Quittiert", "Quittiert", "nicht Quittiert", "Alarmierungsmanagement", "Alarm_ShowAlarm", "Alarm", "des Alarms")
    End Sub
End Class
