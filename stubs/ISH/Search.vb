' Stand-in for the host framework's search contracts (ISH.Search), which are not to be had.
' Providers describe their parameters, run a search and return rows with "go to" entries that
' the host's search panel shows.
Imports System.Data.Common

Namespace ISH.Search

    Public Interface ISearchParameter
        Property Name As String
        Property DisplayName As String
        Property ParameterType As Type
        Property Value As String
        Property UseLike As Boolean
        Property SQLName As String
    End Interface

    Public Class SearchParameter
        Implements ISearchParameter
        Public Property Name As String Implements ISearchParameter.Name
        Public Property DisplayName As String Implements ISearchParameter.DisplayName
        Public Property ParameterType As Type Implements ISearchParameter.ParameterType
        Public Property Value As String = "" Implements ISearchParameter.Value
        Public Property UseLike As Boolean = True Implements ISearchParameter.UseLike
        Public Property SQLName As String Implements ISearchParameter.SQLName

        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal parameterType As Type, Optional ByVal value As String = "", Optional ByVal useLike As Boolean = True, Optional ByVal sqlName As String = Nothing)
            Me.Name = name
            Me.DisplayName = displayName
            Me.ParameterType = parameterType
            Me.Value = value
            Me.UseLike = useLike
            Me.SQLName = If(sqlName, name)
        End Sub
    End Class

    ''' <summary>Something a result row can lead to.</summary>
    Public Interface IAttachedBase
        ReadOnly Property DisplayText As String
    End Interface

    Public Enum RKVElements
        Raum = 49
        Arbeitsplatz = 188
    End Enum

    ''' <summary>A drawing element by RKV id: the host selects it ("Gehe zu ...").</summary>
    Public Class RKVElement
        Implements IAttachedBase
        Public ReadOnly Property DisplayText As String Implements IAttachedBase.DisplayText
        Public ReadOnly Property RKVId As String
        Public ReadOnly Property GewerkID As Integer

        Public Sub New(ByVal displayText As String, ByVal rkvId As String, ByVal gewerkId As Integer)
            Me.DisplayText = displayText
            Me.RKVId = rkvId
            Me.GewerkID = gewerkId
        End Sub
    End Class

    Public Class SearchResultColumn
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property ColumnType As Type
        Public Sub New(ByVal name As String, ByVal displayName As String, ByVal columnType As Type)
            Me.Name = name
            Me.DisplayName = displayName
            Me.ColumnType = columnType
        End Sub
    End Class

    Public Interface ISearchResultEntry
        Function GetValue(ByVal columnName As String) As Object
        ReadOnly Property AttachedObjects As IAttachedBase()
    End Interface

    ''' <summary>A result row taken from a DataRow, with what it leads to.</summary>
    Public Class SearchResultEntryForDataRow
        Implements ISearchResultEntry
        Private ReadOnly m_Row As DataRow
        Public ReadOnly Property AttachedObjects As IAttachedBase() Implements ISearchResultEntry.AttachedObjects

        Public Sub New(ByVal row As DataRow, Optional ByVal attached As IAttachedBase() = Nothing)
            m_Row = row
            AttachedObjects = If(attached, New IAttachedBase() {})
        End Sub

        Public Function GetValue(ByVal columnName As String) As Object Implements ISearchResultEntry.GetValue
            If m_Row.Table.Columns.Contains(columnName) Then Return m_Row(columnName)
            Return Nothing
        End Function
    End Class

    Public Interface ISearchResultList
        ReadOnly Property Columns As List(Of SearchResultColumn)
        ReadOnly Property Entries As List(Of ISearchResultEntry)
    End Interface

    Public Class SearchResult
        Implements ISearchResultList
        Public ReadOnly Property Columns As New List(Of SearchResultColumn) Implements ISearchResultList.Columns
        Public ReadOnly Property Entries As New List(Of ISearchResultEntry) Implements ISearchResultList.Entries

        Public Sub AddResultEntry(ByVal entry As ISearchResultEntry)
            Entries.Add(entry)
        End Sub

        Public Sub InsertResultEntry(ByVal entry As ISearchResultEntry, ByVal index As Integer)
            Entries.Insert(index, entry)
        End Sub
    End Class

    ''' <summary>Base of the search providers the host lists in its search panel.</summary>
    Public MustInherit Class SearchProviderBase
        Protected m_Id As Guid = Guid.NewGuid
        Protected m_Name As String = ""
        Protected m_DisplayName As String = ""
        Protected m_Description As String = ""
        Protected m_Parameters As New List(Of ISearchParameter)

        Public ReadOnly Property Id As String
            Get
                Return m_Id.ToString
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property
        Public ReadOnly Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return m_Description
            End Get
        End Property
        Public ReadOnly Property Parameters As List(Of ISearchParameter)
            Get
                Return m_Parameters
            End Get
        End Property

        Public MustOverride Function Search(ByVal Parameter As List(Of ISearchParameter)) As ISearchResultList

        ''' <summary>
        ''' The parameter name and patterns a quick-search text matches; Nothing as Key when the
        ''' provider has no pattern for it.
        ''' </summary>
        Public Overridable Function SearchStringMatchesSearchPattern(ByVal searchString As String) As KeyValuePair(Of String, String())
            Return New KeyValuePair(Of String, String())
        End Function

        ''' <summary>
        ''' A self-contained WHERE text over the parameters that have a value: each as
        ''' "SQLName like 'value'" (or "=" without like), values quoted with '' doubled and * as %,
        ''' joined with AND. Item2 holds the same values as parameters made by newParameter.
        ''' </summary>
        Protected Function GetSQLWhere(ByVal Parameter As List(Of ISearchParameter), ByVal useAnd As Boolean, ByVal newParameter As Func(Of String, Object, DbParameter)) As Tuple(Of String, List(Of DbParameter))
            Dim parts As New List(Of String)
            Dim pars As New List(Of DbParameter)
            For Each p As ISearchParameter In Parameter
                If String.IsNullOrEmpty(p.Value) Then Continue For
                Dim v As String = p.Value.Replace("*", "%")
                parts.Add(String.Format("{0} {1} '{2}'", If(p.SQLName, p.Name), If(p.UseLike, "like", "="), v.Replace("'", "''")))
                If newParameter IsNot Nothing Then pars.Add(newParameter("@" & p.Name, v))
            Next
            Return Tuple.Create(String.Join(If(useAnd, " AND ", " OR "), parts), pars)
        End Function
    End Class

End Namespace
