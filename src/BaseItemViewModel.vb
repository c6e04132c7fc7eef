' Wraps one DataRowView as a bindable list item with a status value, text and colour, plus an open
' command. Assigning Data raises PropertyChanged and then calls the derived SetStatus, which fills
' the three status properties from the row. The command hands execution and its enabled check to
' the derived OnOpenItem and OnCanOpenItem.
Imports Microsoft.Practices.Prism.Commands

Public MustInherit Class BaseItemViewModel
    Inherits BaseViewModel

    Private m_Data As DataRowView

    Private m_Status As Integer
    Private m_StatusText As String
    Private m_StatusColor As String

    ''' <summary>
    ''' Built as a field initializer, so the command exists before any constructor body runs, even
    ''' when Data is never set.
    ''' </summary>
    Private m_CommandOpenItem As New DelegateCommand(Of Object)(AddressOf OnOpenItem, AddressOf OnCanOpenItem)

    Property Data As DataRowView
        Get
            Return m_Data
        End Get
        Set(value As DataRowView)
            m_Data = value
            OnPropertyChanged("Data")
            ' SetStatus also runs when Data is set to Nothing; the shown overrides check for
            ' Nothing themselves.
            SetStatus()
        End Set
    End Property

    Property Status As Integer
        Get
            Return m_Status
        End Get
        Set(value As Integer)
            m_Status = value
            OnPropertyChanged("Status")
        End Set
    End Property

    Property StatusText As String
        Get
            Return m_StatusText
        End Get
        Set(value As String)
            m_StatusText = value
            OnPropertyChanged("StatusText")
        End Set
    End Property

    Property StatusColor As String
        Get
            Return m_StatusColor
        End Get
        Set(value As String)
            m_StatusColor = value
            OnPropertyChanged("StatusColor")
        End Set
    End Property

    Public ReadOnly Property CommandOpenItem As DelegateCommand(Of Object)
        Get
            Return Me.m_CommandOpenItem
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(rowView As DataRowView)
        ' Going through the property rather than the field makes the derived SetStatus run during
        ' construction, before any derived constructor body.
        Me.Data = rowView
    End Sub

    Public MustOverride Sub SetStatus()

    Protected MustOverride Sub OnOpenItem(param As Object)
    Protected MustOverride Function OnCanOpenItem(param As Object) As Boolean



End Class
