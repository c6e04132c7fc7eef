' Windows Forms plug-in page that shows the WPF info list as the start page. On Load it adds a
' header, builds the list and its view model from the data source fetched in the constructor,
' hosts the list in an ElementHost and, if configured, opens the calendar. GenerateInfoList must
' run before ShowModules and the calendar check, because both use the objects it creates.
Imports System.Windows.Forms
Imports System.Windows.Forms.Integration
Imports TORTERIO.PlugInLib
Imports TORTERIO.LogHandler
Imports TORTERIO.PropertyService
Imports TORTERIO.XMLStructure

<PlugInInfo("Startseite", False),
 SecurityInfo("StartSeite")>
Public Class MainStartPage
    Inherits AbstractPlugInUC

    Public Const ProvidedName As String = "StartSeite"

    Private m_InfoListVM As InfoListViewModel
    Private m_InfoList As ucInfoList
    Private m_datasource As TORTERIODataSource

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_datasource = XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource)
    End Sub

    Private Sub ucStartPage_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            LoadHeader()
            GenerateInfoList()
            ShowModules()
            ' The setting defaults to False, so the calendar opens on load only when it is
            ' explicitly set.
            If TORTERIO.PropertyService.Get(Of Boolean)("ELDATIAView.StartSeite.CalendarDefault", False) Then
                m_InfoListVM.CommandShowCalendar.Execute(Nothing)
            End If
        Catch ex As Exception
            ShowError(GetType(MainStartPage), "Fehler beim Laden der Startseite!" & vbNewLine & ex.ToString, ex)
        End Try

    End Sub

    Private Sub GenerateInfoList()
        m_InfoListVM = New InfoListViewModel(m_datasource, Me.PlugInManager)
        m_InfoList = New ucInfoList
        m_InfoList.ViewModel = m_InfoListVM
    End Sub

    Private Sub LoadHeader()
        Dim ucHead As New ucHeader
        panTop.Controls.Add(ucHead)
        ucHead.Title = "Startseite"
        ucHead.ShowReports = False
        ucHead.ShowHelp = False
        ucHead.ShowReserve = False
        ucHead.Dock = DockStyle.Fill
    End Sub

    Private Sub ShowModules()
        Dim xHost As New ElementHost
        xHost.Dock = DockStyle.Fill
        xHost.Child = m_InfoList
        Panel1.Controls.Add(xHost)
    End Sub

End Class
