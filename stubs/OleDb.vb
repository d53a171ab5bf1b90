' Stand-in for the OLE DB provider (Microsoft Jet), a Windows component that cannot be had here.
' It holds only the members that b3 calls and hands each on to Mono.Data.Sqlite: the connection
' string passes through unchanged (Data Source names the SQLite file, Provider is ignored) and
' the ? parameters bind in the order they are added.
Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly Inner As New Mono.Data.Sqlite.SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Inner.ConnectionString = connectionString
        End Sub

        Public WriteOnly Property ConnectionString As String
            Set(ByVal value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly inner As New Mono.Data.Sqlite.SqliteCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public WriteOnly Property CommandText As String
            Set(ByVal value As String)
                inner.CommandText = value
            End Set
        End Property

        Public WriteOnly Property Connection As OleDbConnection
            Set(ByVal value As OleDbConnection)
                inner.Connection = value.Inner
            End Set
        End Property

        Public ReadOnly Property Parameters As Mono.Data.Sqlite.SqliteParameterCollection
            Get
                Return inner.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return inner.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return inner.ExecuteScalar()
        End Function

        Public Sub Dispose()
            inner.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly inner As Mono.Data.Sqlite.SqliteDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            inner = New Mono.Data.Sqlite.SqliteDataAdapter(selectCommandText, selectConnection.Inner)
        End Sub

        ' Mono's DataGridView, bound to a table that a refill takes from empty to full, moves onto
        ' its new row too early: the view keeps a pending new row and the grid shows none of the
        ' rows. The pending row is dropped and the view reset, so that a bound grid shows them.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Fill = inner.Fill(dataSet, srcTable)
            Dim view As DataView = dataSet.Tables(srcTable).DefaultView
            For Each row As DataRowView In view
                If row.IsNew Then row.CancelEdit()
            Next
            Dim states As DataViewRowState = view.RowStateFilter
            view.RowStateFilter = DataViewRowState.None
            view.RowStateFilter = states
        End Function

        Public Sub Dispose()
            If inner IsNot Nothing Then inner.Dispose()
        End Sub
    End Class
End Namespace
