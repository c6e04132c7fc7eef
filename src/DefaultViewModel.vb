''' <summary>
''' Item with no behaviour: SetStatus and OnOpenItem do nothing and OnCanOpenItem returns False, so
''' its open command stays disabled.
''' </summary>
Public Class DefaultViewModel
    Inherits BaseItemViewModel

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        MyBase.New(rowView)
    End Sub

    Public Overrides Sub SetStatus()

    End Sub

    Protected Overrides Sub OnOpenItem(param As Object)

    End Sub

    Protected Overrides Function OnCanOpenItem(param As Object) As Boolean
        Return False
    End Function
End Class
