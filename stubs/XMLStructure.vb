' Plain stand-in for the host program's project structure (TORTERIO.XMLStructure): the active
' project and its data sources. The host's SQL Server database is an in-memory DataSet here.
Namespace TORTERIO.XMLStructure

    Public Class XMLProject
        Public Shared Property ActiveProject As XMLProject

        Private ReadOnly m_DataSources As TORTERIODataSource()

        Public Sub New(ParamArray dataSources As TORTERIODataSource())
            m_DataSources = dataSources
        End Sub

        ''' <summary>The data source of that name, or Nothing.</summary>
        Public Function GetDataSource(name As String) As TORTERIODataSource
            Return m_DataSources.FirstOrDefault(Function(ds) ds.DataSetName = name)
        End Function
    End Class

    ''' <summary>A data source: its tables, named as in the host's database.</summary>
    Public Class TORTERIODataSource
        Inherits DataSet

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

End Namespace
