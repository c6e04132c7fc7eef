' Plain stand-in for the host program's business layer (TORTERIO.BLL): it reads and writes the
' tables of the in-memory data source as the host does its database.
'   T_FM_Startseite_Filter   the saved start page view: UserID, Provider, Modus, EyesUID, Zoom, ShowCalender
'   T_Search_Filter          the saved search filters: UID, DisplayName, Description, Groups, ExactSearch,
'                            Provider, CRUID, Color, ModiUid
'   T_Search_FilterValue     their values: FilterUID, ValueName, Value, Inverted, OrConnected
'   T_Search_FilterModus     the filter modes: UID, Name
Imports TORTERIO.XMLStructure

Namespace TORTERIO.BLL

    Public Class FMStartPage
        ''' <summary>The user's saved view, or Nothing.</summary>
        Public Shared Function GetSavedViewFromDB(ds As TORTERIODataSource, userID As Integer) As DataRow
            Return ds.Tables("T_FM_Startseite_Filter").Rows.Cast(Of DataRow).FirstOrDefault(Function(row) row("UserID") = userID)
        End Function

        ''' <summary>
        ''' One row per filter value (a filter without values gives one row with empty value columns)
        ''' of the filters that the user made or that are shared with groups, for the providers
        ''' given as 'A','B' (Nothing: for every provider).
        ''' </summary>
        Public Shared Function GetStartPageFilterWithValues(ds As TORTERIODataSource, userID As Integer, providers As String, groups As Object, groupLevel As Integer) As DataTable
            Dim filters As DataTable = ds.Tables("T_Search_Filter")
            Dim values As DataTable = ds.Tables("T_Search_FilterValue")
            Dim providerNames As String() = If(providers Is Nothing, Nothing, providers.Split(","c).Select(Function(name) name.Trim("'"c)).ToArray)
            Dim result As DataTable = filters.Clone()
            For Each column As DataColumn In values.Columns
                If column.ColumnName <> "FilterUID" Then result.Columns.Add(column.ColumnName, column.DataType)
            Next
            For Each filter As DataRow In filters.Rows
                If (providerNames Is Nothing OrElse providerNames.Contains(filter("Provider").ToString)) AndAlso
                   (filter("CRUID") = userID OrElse filter("Groups").ToString <> "") Then
                    Dim filterValues = values.Rows.Cast(Of DataRow).Where(Function(value) value("FilterUID").Equals(filter("UID"))).ToList
                    If filterValues.Count = 0 Then filterValues.Add(Nothing)
                    For Each value As DataRow In filterValues
                        Dim row As DataRow = result.Rows.Add(filter.ItemArray)
                        If value IsNot Nothing Then
                            For Each column As DataColumn In values.Columns
                                If column.ColumnName <> "FilterUID" Then row(column.ColumnName) = value(column)
                            Next
                        End If
                    Next
                End If
            Next
            Return result
        End Function
    End Class

    Public Class FMDataSearch
        Public Shared Function SelectFilterModis(ds As TORTERIODataSource) As DataView
            Return ds.Tables("T_Search_FilterModus").DefaultView
        End Function
    End Class

    ''' <summary>Inserts a row into a table, or updates the rows that match every where-parameter.</summary>
    Public Class InsertUpateManager
        Private ReadOnly m_Table As DataTable
        Private ReadOnly m_Data As New Dictionary(Of String, Object)
        Private ReadOnly m_Where As New Dictionary(Of String, Object)

        Public Sub New(ds As TORTERIODataSource, table As String)
            m_Table = ds.Tables(table)
        End Sub

        Public Sub AddDataParameter(name As String, value As Object)
            m_Data(name) = value
        End Sub

        Public Sub AddWhereParameter(name As String, value As Object)
            m_Where(name) = value
        End Sub

        Public Sub PerformInsert()
            Dim row As DataRow = m_Table.NewRow()
            SetData(row)
            m_Table.Rows.Add(row)
        End Sub

        Public Sub PerformUpdate()
            For Each row As DataRow In m_Table.Rows
                If m_Where.All(Function(where) row(where.Key) = where.Value) Then SetData(row)
            Next
        End Sub

        Private Sub SetData(row As DataRow)
            For Each value In m_Data
                row(value.Key) = value.Value
            Next
        End Sub
    End Class

    ''' <summary>An order's status number as text.</summary>
    Public Class StatusTextConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
            Select Case CInt(value)
                Case 0 : Return "Neu"
                Case 1 : Return "In Bearbeitung"
                Case 2 : Return "Erledigt"
                Case Else : Return "Unbekannt"
            End Select
        End Function
    End Class

    ''' <summary>An order's status number as its colour.</summary>
    Public Class AuftragStatusColorConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
            Select Case CInt(value)
                Case 0 : Return "#0000FF"
                Case 1 : Return "#FFA500"
                Case 2 : Return "#008000"
                Case Else : Return "#808080"
            End Select
        End Function
    End Class

End Namespace
