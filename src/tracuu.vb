''' <summary>
''' Lookup dialog: on load it fills grid luoi with every dv and tendv row of table dv in the common
''' file _fchung. Picking a row stores its code in the shared _xgiatri and closes the dialog.
''' </summary>
Public Class tracuu

    Private Sub tracuu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ds As New DataSet
        Dim adta As New OleDb.OleDbDataAdapter("select dv, tendv from dv", New OleDb.OleDbConnection(_fchung))
        adta.Fill(ds, "dv")
        adta.Dispose()
        luoi.DataSource = ds.Tables("dv")
    End Sub

    ' A double-click on a row, or Enter, chooses its unit code and closes the dialog.
    Private Sub luoi_chon(ByVal sender As Object, ByVal e As System.EventArgs) Handles luoi.CellDoubleClick, luoi.KeyDown
        If TypeOf e Is KeyEventArgs AndAlso CType(e, KeyEventArgs).KeyCode <> Keys.Enter Then Exit Sub
        If luoi.CurrentRow Is Nothing Then Exit Sub
        ' Cells(0) is dv, the first column of the select.
        _xgiatri = luoi.CurrentRow.Cells(0).Value.ToString()
        Close()
    End Sub
End Class
