' Base for per-module view models that expose a data source, a DataView and a title for binding.
' Every construction fetches the data source named "DRARALIO_SQLServer" from
' XMLProject.ActiveProject. Derived classes supply the module type, name, icon and the GetData
' query, and PluginName is derived from ModulType.
Imports TORTERIO.XMLStructure
Imports DataSearch.Core

Public MustInherit Class BaseModulViewModel
    Inherits BaseViewModel

    Private m_ds As TORTERIODataSource
    Private m_Data As DataView
    Private m_Title As String

    MustOverride ReadOnly Property ModulType As ModulNames
    MustOverride ReadOnly Property ProvidedName As String
    MustOverride ReadOnly Property Icon As Drawing.Icon

    Public Property Ds As TORTERIODataSource
        Get
            Return Me.m_ds
        End Get
        Set(value As TORTERIODataSource)
            Me.m_ds = value
        End Set
    End Property

    Public Property Data As DataView
        Get
            Return Me.m_Data
        End Get
        Set(value As DataView)
            Me.m_Data = value
            OnPropertyChanged("Data")
        End Set
    End Property

    Public Property Title As String
        Get
            Return Me.m_Title
        End Get
        Set(value As String)
            Me.m_Title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    ReadOnly Property PluginName As String
        Get
            ' ToString on the enum yields the member name, e.g. Abfall gives "Abfall", not "3".
            Return Me.ModulType.ToString
        End Get
    End Property

    MustOverride Function GetData(Optional filter As spFilter = Nothing) As DataTable

    Public Sub New()
        Me.m_ds = XMLProject.ActiveProject.GetDataSource("DRARALIO_SQLServer")
    End Sub
End Class
