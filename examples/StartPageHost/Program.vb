' Does the host program's part for the start page plug-in, and no more: the active project with
' its data source, a signed-in user, one module's search provider, and the page in a window.
Imports System.Windows.Forms
Imports DataSearch.Core
Imports DRARALIOSecure
Imports GarlaRen
Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure

''' <summary>
''' Sets up what the start page reads from its host: the data source tables with three saved
''' filters, the signed-in user and the order provider in the plug-in manager, and only then the
''' page in a Windows Forms window.
''' </summary>
Module Program

    ''' <summary>
    ''' Mode keys used both by the T_Search_FilterModus rows and by the ModiUid of the saved
    ''' filters; Guid.Empty is the third mode, 'Alle'.
    ''' </summary>
    Private ReadOnly Standard As New Guid("6F1C2C55-3C55-4E0B-9C55-0A1E52C3D101")
    Private ReadOnly Pruefung As New Guid("6F1C2C55-3C55-4E0B-9C55-0A1E52C3D102")

    <STAThread>
    Sub Main()
        ' The name that the plug-in's setting DataSource gives by default.
        Dim ds As New TORTERIODataSource("DRARALIO_SQLServer")
        ' This table gets no rows, so user 1 starts with no saved view.
        ds.Tables.Add("T_FM_Startseite_Filter").Columns.AddRange({New DataColumn("UserID", GetType(Integer)), New DataColumn("Provider"), New DataColumn("Modus"),
            New DataColumn("EyesUID"), New DataColumn("Zoom", GetType(Double)), New DataColumn("ShowCalender", GetType(Boolean))})
        Dim modes As DataTable = ds.Tables.Add("T_Search_FilterModus")
        modes.Columns.AddRange({New DataColumn("UID", GetType(Guid)), New DataColumn("Name")})
        ' A filter with this mode is the one GetModusFilter falls back to when no filter exists
        ' for the asked mode.
        modes.Rows.Add(Guid.Empty, "Alle")
        modes.Rows.Add(Standard, "Standard")
        modes.Rows.Add(Pruefung, "Prüfung")
        Dim filters As DataTable = ds.Tables.Add("T_Search_Filter")
        filters.Columns.AddRange({New DataColumn("UID", GetType(Guid)), New DataColumn("DisplayName"), New DataColumn("Description"), New DataColumn("Groups"),
            New DataColumn("ExactSearch", GetType(Boolean)), New DataColumn("Provider"), New DataColumn("CRUID", GetType(Integer)), New DataColumn("Color"), New DataColumn("ModiUid", GetType(Guid))})
        Dim values As DataTable = ds.Tables.Add("T_Search_FilterValue")
        values.Columns.AddRange({New DataColumn("FilterUID", GetType(Guid)), New DataColumn("ValueName"), New DataColumn("Value"),
            New DataColumn("Inverted", GetType(Boolean)), New DataColumn("OrConnected", GetType(Boolean))})
        ' Example: both 'Offene Aufträge' filters share a name, so they form one display filter
        ' with sub-filters for Standard (StatusNum 0, finds 'Heizung warten') and Prüfung
        ' (StatusNum 1, finds 'Fenster reinigen'); 'Erledigte Aufträge' serves every mode and
        ' finds 'Dach prüfen'.
        For Each saved In {("Offene Aufträge", Standard, "0"), ("Offene Aufträge", Pruefung, "1"), ("Erledigte Aufträge", Guid.Empty, "2")}
            Dim uid As Guid = Guid.NewGuid
            ' Provider 'Auftrag' equals OrderSearchProvider's Name, and CRUID 1 equals the user
            ' signed in below, which lets the filter query take these rows although Groups is
            ' empty.
            filters.Rows.Add(uid, saved.Item1, "", "", True, "Auftrag", 1, "#FF4682B4", saved.Item2)
            ' ValueName must match both the provider's parameter name and its item column,
            ' StatusNum.
            values.Rows.Add(uid, "StatusNum", saved.Item3, False, False)
        Next
        XMLProject.ActiveProject = New XMLProject(ds)

        DRARALIOSecurityProvider.CurrentUser = New DRARALIOUser With {.ID = 1, .GroupLevel = 100}

        Dim orders As New OrderSearchProvider
        ' The key equals the Provider value stored with the saved filters.
        PlugInManager.Instance.SearchProviders.Add(orders.Name, orders)

        Dim form As New Form With {.Text = "Startseite", .Width = 900, .Height = 600}
        Try
            form.Controls.Add(CreatePage())
        Catch ex As TypeLoadException
            ' Mono has no WPF, and the page holds its WPF list: the host reports the plug-in as not loaded.
            form.Controls.Add(New Label With {.Text = "Die Startseite kann nicht geladen werden:" & vbNewLine & ex.Message, .Dock = DockStyle.Fill})
        End Try
        Application.Run(form)
    End Sub

    ''' <summary>
    ''' Kept apart from Main so that a MainStartPage that cannot be loaded raises its
    ''' TypeLoadException when this method is compiled at its call, inside Main's Try, not before
    ''' Main runs.
    ''' </summary>
    Private Function CreatePage() As Control
        Return New MainStartPage With {.PlugInManager = PlugInManager.Instance, .Dock = DockStyle.Fill}
    End Function

    ''' <summary>Stands in for the order module: it searches its items by the parameters it gets.</summary>
    Private Class OrderSearchProvider
        Implements ISearchProvider

        ''' <summary>
        ''' Holds one row for each StatusNum 0, 1 and 2, due two days ago and three and five days
        ''' from today.
        ''' </summary>
        Private ReadOnly m_Items As New DataTable

        Public Sub New()
            m_Items.Columns.AddRange({New DataColumn("ID", GetType(Integer)), New DataColumn("Titel"), New DataColumn("Faellig", GetType(Date)), New DataColumn("StatusNum", GetType(Integer))})
            m_Items.Rows.Add(1, "Heizung warten", Date.Today.AddDays(3), 0)
            m_Items.Rows.Add(2, "Fenster reinigen", Date.Today.AddDays(5), 1)
            m_Items.Rows.Add(3, "Dach prüfen", Date.Today.AddDays(-2), 2)
        End Sub

        Public ReadOnly Property Name As String = "Auftrag" Implements ISearchProvider.Name
        Public ReadOnly Property DisplayName As String = "Aufträge" Implements ISearchProvider.DisplayName
        Public ReadOnly Property PluginName As String = "Auftragsverwaltung" Implements ISearchProvider.PluginName
        Public ReadOnly Property PluginIcon As Drawing.Icon = Drawing.SystemIcons.Application Implements ISearchProvider.PluginIcon
        Public ReadOnly Property Parameters As New List(Of ISearchParameter) From {New SearchParameter("StatusNum", GetType(Integer))} Implements ISearchProvider.Parameters
        Public ReadOnly Property SortDateColumn As String = "Faellig" Implements ISearchProvider.SortDateColumn
        Public ReadOnly Property ItemIDColumn As String = "ID" Implements ISearchProvider.ItemIDColumn
        Public ReadOnly Property ItemTitleColumn As String = "Titel" Implements ISearchProvider.ItemTitleColumn

        ''' <summary>Rows whose column of each given parameter equals (exact) or contains its value,
        ''' inverted where asked, joined by And, or by Or where the parameter says.</summary>
        Public Function Search(parameters As List(Of ISearchParameter), exactSearch As Boolean) As ISearchResultList Implements ISearchProvider.Search
            ' Clone copies only the columns; matching rows are added with ImportRow.
            Dim found As DataTable = m_Items.Clone()
            For Each item As DataRow In m_Items.Rows
                ' Stays Nothing until the first parameter that has a value, whose hit is taken as
                ' is, whatever its IsOrConnected.
                Dim matches As Boolean? = Nothing
                For Each parameter In parameters.Where(Function(p) p.Value IsNot Nothing)
                    Dim text As String = item(parameter.Name).ToString
                    ' Exact search compares the whole text, else a substring, and Xor flips the
                    ' hit when inverted. Example: StatusNum '1', exact, hits only row 2; inverted,
                    ' rows 1 and 3.
                    Dim hit As Boolean = If(exactSearch, text = CStr(parameter.Value), text.Contains(CStr(parameter.Value))) Xor parameter.IsInverted
                    ' Folded strictly left to right with no And-before-Or precedence: hits True,
                    ' False, True, only the third Or-connected, give (True And False) Or True =
                    ' True.
                    matches = If(matches Is Nothing, hit, If(parameter.IsOrConnected, matches Or hit, matches And hit))
                Next
                ' When no parameter holds a value, matches stays Nothing and every row is found.
                If matches.GetValueOrDefault(True) Then found.ImportRow(item)
            Next
            Return New SearchResultList(found)
        End Function
    End Class

End Module
