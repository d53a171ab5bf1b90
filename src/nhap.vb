' Edits the rows of the table named in `_bang`, one record at a time and as a grid. The table's
' columns are dv, d1 through d`_sltruong`, and id. `nhap_Load` builds the select in `msql` and
' fills `ds` once. `ShowData` then copies the row at `CurrentRow` into dv, Tid and the TextBox
' fields, and the navigation buttons only move `CurrentRow`. Every write (`Bghi`, `Bxoa`, and grid
' `Button2`/`Button3`) runs a positional-parameter command and then refills `ds` with `msql`, so
' `nhap_Load` must have run first. An empty Tid marks the shown record as new, which makes `Bghi`
' insert rather than update.
Imports System.Data.OleDb
Partial Public Class nhap
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the one DataTable named by `_bang`. The grid binds to this table, and every refill
    ''' clears it and fills it again.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' Index into the Rows of the `ds` table, not into the possibly filtered grid.
    ''' </summary>
    Dim CurrentRow As Integer
    ''' <summary>
    ''' Built once in `nhap_Load` and reused by every refill.
    ''' </summary>
    Dim msql As String
    ''' <summary>
    ''' Opened and closed around each operation. `Button2` and `Button3` replace it with a new
    ''' connection on `_fdata`.
    ''' </summary>
    Dim con As New OleDbConnection

    Friend WithEvents Tid As System.Windows.Forms.TextBox
    Friend WithEvents thung As System.Windows.Forms.Panel
    Friend WithEvents ldv As System.Windows.Forms.TextBox
    Friend WithEvents bthungt As System.Windows.Forms.Button
    Friend WithEvents dluoi As System.Windows.Forms.DataGridView

    Private Sub nhap_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim adta As New OleDb.OleDbDataAdapter
        Dim i As Integer
        Dim ctrl As Control
        ' The title comes from the first two characters of `_bang`; for example, a table named
        ' "hdX" gives the district title.
        If Mid(_bang, 1, 2) = "hd" Then Me.Text = "Thống kê cấp huyện"
        If Mid(_bang, 1, 2) = "td" Then Me.Text = "Thống kê cấp tỉnh"
        If Mid(_bang, 1, 2) = "ha" Then Me.Text = "Thống kê cấp tỉnh + huyện"
        dv.Text = ""
        For i = 1 To _sltruong
            ' The `ControlCollection` string indexer is case-insensitive, so "label1" and
            ' "textbox1" find controls named Label1 and TextBox1.
            Me.Controls("label" & i.ToString).Text = "D" & i
            Me.Controls("textbox" & i.ToString).Text = ""
        Next
        For Each ctrl In Me.Controls
            If TypeOf ctrl Is TextBox Then
                ' `Mid` compares case-sensitively here, so only names beginning exactly "TextBox"
                ' get the digit filter.
                If Mid(ctrl.Name, 1, 7) = "TextBox" Then AddHandler ctrl.KeyPress, AddressOf txt_KeyPress
            End If
        Next
        con.ConnectionString = _fdata
        CurrentRow = 0

        con.Open()
        msql = "select dv"
        For i = 1 To _sltruong
            ' With `_sltruong` = 2, `msql` becomes "select dv,d1 as d1,d2 as d2,id from T". In the
            ' grid this puts dv at column 0, the d columns at 1 to `_sltruong`, and id at
            ' `_sltruong`+1.
            msql += ",d" & i.ToString & " as d" & i.ToString
        Next
        msql = msql & ",id from " & _bang
        adta = New OleDb.OleDbDataAdapter(msql, con)
        adta.Fill(ds, _bang)
        adta.Dispose()
        ShowData(CurrentRow)
        con.Close()
    End Sub

    Private Sub ShowData(ByVal vitri As Integer)
        Dim k As Integer
        If ds.Tables(_bang).Rows.Count > 0 Then
            ' A `vitri` outside the table, or a missing column, is swallowed by the empty Catch,
            ' which leaves whatever fields were already filled.
            Try
                dv.Text = ds.Tables(_bang).Rows(vitri)("dv").ToString()
                Tid.Text = ds.Tables(_bang).Rows(vitri)("id").ToString()
                For k = 1 To _sltruong
                    Me.Controls("textbox" & k.ToString).Text = ds.Tables(_bang).Rows(vitri)("d" & k.ToString).ToString()
                Next
            Catch ex As Exception
            End Try
        Else
            ' With no rows, every field is blanked, so Tid is empty and the next save inserts.
            dv.Text = Nothing
            Tid.Text = Nothing
            For k = 1 To _sltruong
                Me.Controls("textbox" & k.ToString).Text = Nothing
            Next
        End If
    End Sub

    Private Sub ExitNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exitnow.Click
        ' A VB string equals Nothing when it is empty, so an unsaved new record is passed to
        ' `Bghi` before closing; `Bghi` writes nothing when dv is empty.
        If Tid.Text = Nothing Then Bghi_Click(sender, e)
        ds.Dispose()
        ds.Clear()
        con.Close()
        Close()
    End Sub

    Private Sub First_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles First.Click
        CurrentRow = 0
        ShowData(CurrentRow)
    End Sub

    Private Sub Previous_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Previous.Click
        If CurrentRow <> 0 Then
            CurrentRow = CurrentRow - 1
            ShowData(CurrentRow)
        Else
            MsgBox("Bản ghi đầu!")
        End If
    End Sub

    Private Sub Forward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Forward.Click
        ' Stops at the last index; `Count`-1 is the last valid row.
        If CurrentRow = ds.Tables(_bang).Rows.Count - 1 Then
            MsgBox("Bản ghi cuối!")
        Else
            CurrentRow = CurrentRow + 1
            ShowData(CurrentRow)
        End If
    End Sub

    Private Sub Last_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Last.Click
        CurrentRow = ds.Tables(_bang).Rows.Count - 1
        ShowData(CurrentRow)
    End Sub
    Private Sub nhap_down(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' `KeyData` includes modifiers, so Shift+Enter does not match. Suppressing the key keeps
        ' Enter or the arrow keys from reaching the focused control before focus moves.
        If e.KeyData = Keys.Enter Or e.KeyData = Keys.Down Or e.KeyData = Keys.Up Then
            e.SuppressKeyPress = True
            If e.KeyData = Keys.Up Then
                SendKeys.Send("+{TAB}")
            Else
                SendKeys.Send("{TAB}")
            End If
        End If
    End Sub
    ' The digit filter that nhap_Load attaches to the TextBox fields.
    Private Sub txt_KeyPress(ByVal sender As Object, _
        ByVal e As KeyPressEventArgs)
        ' Backspace is let through. Any other key that `Char.IsNumber` rejects is marked handled
        ' and never typed; `IsNumber` also accepts non-ASCII numeric characters.
        If e.KeyChar <> ControlChars.Back Then
            If Char.IsNumber(e.KeyChar) Then
                ' Do nothing
            Else
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub Bghi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bghi.Click
        Dim cmd As New OleDbCommand
        Dim adta As New OleDbDataAdapter
        Dim chuoi1 As String
        Dim i As Integer
        ' Nothing is saved without a dv; Tid decides between insert (empty) and update.
        If dv.Text <> Nothing Then
            If Tid.Text = Nothing Then
                chuoi1 = "insert into " & _bang & " (dv"
                For i = 1 To _sltruong
                    chuoi1 += ",d" & i.ToString
                Next
                chuoi1 += ") values(?"
                ' OleDb binds ? placeholders by position, so parameters must be added in the same
                ' order as the placeholders; the @ names are ignored.
                cmd.Parameters.AddWithValue("@dv", dv.Text)
                For i = 1 To _sltruong
                    If String.IsNullOrEmpty(Me.Controls("textbox" & i.ToString).Text) Then
                        ' Blank fields are written back as "0" on screen and in the database.
                        Me.Controls("textbox" & i.ToString).Text = "0"
                    End If
                    chuoi1 += ",?"
                    cmd.Parameters.AddWithValue("@d" & i.ToString, Me.Controls("textbox" & i.ToString).Text)
                Next
                chuoi1 += ")"
                Try
                    con.Open()
                    cmd.CommandText = chuoi1
                    cmd.Connection = con
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()

                    ds.Dispose()
                    adta.Dispose()
                    ds.Clear()

                    adta = New OleDbDataAdapter(msql, con)
                    adta.Fill(ds, _bang)
                    adta.Dispose()
                Finally
                    con.Close()
                End Try
                ' Moves to the last row of the refilled table.
                CurrentRow = ds.Tables(_bang).Rows.Count - 1
                ShowData(ds.Tables(_bang).Rows.Count - 1)
            Else
                chuoi1 = "update " & _bang & " set dv=?"
                cmd.Parameters.AddWithValue("@dv", dv.Text)
                ' The update is split into two commands on the same id. This first one sets dv and
                ' d1 to d124, and the second sets d125 to d`_sltruong`.
                For i = 1 To 124
                    If String.IsNullOrEmpty(Me.Controls("textbox" & i.ToString).Text) Then
                        Me.Controls("textbox" & i.ToString).Text = "0"
                    End If
                    chuoi1 += ",d" & i.ToString & "=?"
                    cmd.Parameters.AddWithValue("@d" & i.ToString, Me.Controls("textbox" & i.ToString).Text)
                Next
                chuoi1 += " where id=?"
                ' `CLng` throws if Tid holds anything that is not a whole number.
                cmd.Parameters.AddWithValue("@id", CLng(Tid.Text))
                Try
                    con.Open()
                    cmd.CommandText = chuoi1
                    cmd.Connection = con
                    cmd.ExecuteNonQuery()
                    'lu cong thuc
                    If TextBox125.Text = Nothing Then TextBox125.Text = "0"
                    cmd = New OleDbCommand
                    chuoi1 = "update " & _bang & " set d125=?"
                    cmd.Parameters.AddWithValue("@d125", TextBox125.Text)
                    For i = 126 To _sltruong
                        If String.IsNullOrEmpty(Me.Controls("textbox" & i.ToString).Text) Then
                            Me.Controls("textbox" & i.ToString).Text = "0"
                        End If
                        chuoi1 += ",d" & i.ToString & "=?"
                        cmd.Parameters.AddWithValue("@d" & i.ToString, Me.Controls("textbox" & i.ToString).Text)
                    Next
                    chuoi1 += " where id=?"
                    cmd.Parameters.AddWithValue("@id", CLng(Tid.Text))
                    cmd.CommandText = chuoi1
                    cmd.Connection = con
                    cmd.ExecuteNonQuery()
                    'het
                    cmd.Dispose()

                    ds.Dispose()
                    adta.Dispose()
                    ds.Clear()

                    adta = New OleDbDataAdapter(msql, con)
                    adta.Fill(ds, _bang)
                    adta.Dispose()
                Finally
                    con.Close()
                End Try
                ShowData(CurrentRow)
            End If
        End If
    End Sub

    Private Sub dv_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dv.TextChanged
        ' Runs on every keystroke. The label shows the `htracuu` result for the current dv text.
        Ltendv.Text = htracuu(dv.Text, _fchung, "dv", "1=1").Trim
    End Sub

    Private Sub dv_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dv.Validating
        Dim sosanh As String
        Dim i As Integer
        Dim j As Integer
        ' An empty dv opens the `tracuu` dialog. `_xgiatri` is cleared first, so a dialog that
        ' sets nothing leaves dv empty.
        If dv.Text.Trim = Nothing Then
            _xgiatri = ""
            tracuu.ShowDialog()
            dv.Text = _xgiatri
        Else
            Ltendv.Text = htracuu(dv.Text, _fchung, "dv", "1=1").Trim
            If Ltendv.Text = Nothing Then
                MsgBox("Nhập không đúng đơn vị!")
                ' Cancelling keeps focus in dv until `htracuu` returns a non-empty result for it.
                e.Cancel = True
            End If

            ' The duplicate scan only warns and does not cancel. It compares the right-trimmed
            ' stored dv with the untrimmed text, and it includes the row currently shown.
            j = ds.Tables(_bang).Rows.Count
            For i = 0 To j - 1
                sosanh = RTrim(ds.Tables(_bang).Rows(i)("dv").ToString)
                If sosanh = dv.Text Then
                    MsgBox("Đơn vị này đã nhập rồi!")
                End If
            Next
        End If
    End Sub

    Private Sub Bshowdata_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bshowdata.Click
        If ds.Tables(_bang).Rows.Count > 0 Then
            ' Shown before binding: Mono's grid binds again when its window is made, losing the
            ' column settings below.
            thung.Visible = True
            dluoi.DataSource = ds.Tables(_bang)
            ' Freezing column 0 keeps dv in view while scrolling across the d columns; the id
            ' column is read-only.
            dluoi.Columns(0).Frozen = True
            dluoi.Columns(_sltruong + 1).ReadOnly = True
            dluoi.Columns(_sltruong + 1).DefaultCellStyle.BackColor = Color.AntiqueWhite
            dluoi.Columns(0).DefaultCellStyle.BackColor = Color.AntiqueWhite
            dluoi.ColumnHeadersDefaultCellStyle.BackColor = Color.AntiqueWhite
            dluoi.Focus()
        End If
    End Sub
    Private Sub bthungt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Takes the grid index directly, which matches `ds` row order only when the view is
        ' unfiltered and unsorted.
        CurrentRow = dluoi.CurrentRow.Index
        ShowData(CurrentRow)
        thung.Visible = False
    End Sub

    Private Sub Bthem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bthem.Click
        Dim i As Integer
        ' A pending new record is saved first. The cleared fields leave Tid empty, so the next
        ' `Bghi` inserts.
        If Tid.Text = Nothing Then Bghi_Click(sender, e)
        dv.Clear()
        Tid.Clear()
        For i = 1 To _sltruong
            Me.Controls("textbox" & i.ToString).Text = ""
        Next
        dv.Select()
        Tid.Text = Nothing
    End Sub

    Private Sub Bxoa_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bxoa.Click
        Dim cmd As New OleDbCommand
        Dim adta As New OleDbDataAdapter
        Dim chuoi1 As String
        If Tid.Text <> Nothing Then
            ' Deletes by id, refills, and returns to the first row, since the old index may no
            ' longer exist.
            chuoi1 = "delete from " & _bang & " where id=?"
            con.Open()
            cmd = New OleDbCommand(chuoi1, con)
            cmd.Parameters.AddWithValue("@id", CLng(Tid.Text))
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            ds.Dispose()
            adta.Dispose()
            ds.Clear()
            MsgBox("Một bản ghi đã bị xoá!")
            adta = New OleDbDataAdapter(msql, con)
            adta.Fill(ds, _bang)
            adta.Dispose()
            con.Close()
            CurrentRow = 0
            ShowData(0)
        End If
    End Sub

    Private Sub bthungt_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bthungt.Click
        Dim dong As DataGridViewRow = dluoi.Rows(dluoi.CurrentRow.Index)
        ' Reads id from the grid cell at `_sltruong`+1; with `_sltruong` = 2 that is column 3.
        Dim ms As String = dong.Cells(_sltruong + 1).Value.ToString()
        Dim k, j As Integer
        j = ds.Tables(_bang).Rows.Count
        ' Matches on id, so the correct table row is found even when `Button1` has filtered the
        ' grid. The last match wins, and if nothing matches `CurrentRow` stays unchanged.
        For k = 0 To j - 1
            If ds.Tables(_bang).Rows(k)("id").ToString() = ms Then
                CurrentRow = k
            End If
        Next
        ShowData(CurrentRow)
        thung.Visible = False
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim cmd As New OleDbCommand
        Dim adta As New OleDbDataAdapter
        Dim dong As DataGridViewRow = dluoi.Rows(dluoi.CurrentRow.Index)
        Dim chuoi1 As String
        con = New OleDbConnection(_fdata)
        con.Open()
        ' A new grid row has a null id, and null-valued cells give an empty string here, so an
        ' empty id selects insert.
        Dim id As String = dong.Cells(_sltruong + 1).Value.ToString()
        Dim i As Integer
        If id <> Nothing Then
            chuoi1 = "update " & _bang & " set dv=?"
            cmd.Parameters.AddWithValue("@dv", dong.Cells(0).Value.ToString)
            For i = 1 To _sltruong
                chuoi1 += ",D" & i.ToString & "=?"
                ' The update branch sends cells as they are, while the insert branch below turns
                ' empty cells into "0", reusing `id` as the holder.
                cmd.Parameters.AddWithValue("@D" & i.ToString, dong.Cells(i).Value.ToString())
            Next
            chuoi1 += " where id = ?"
            cmd.Parameters.AddWithValue("@id", CLng(id))
        Else
            chuoi1 = "insert into " & _bang & "(dv"
            For i = 1 To _sltruong
                chuoi1 += ",D" & i.ToString
            Next
            chuoi1 += ") values (?"
            cmd.Parameters.AddWithValue("@dv", dong.Cells(0).Value.ToString)
            For i = 1 To _sltruong
                If dong.Cells(i).Value.ToString = Nothing Then
                    id = "0"
                Else
                    id = dong.Cells(i).Value.ToString
                End If
                chuoi1 += ",?"
                cmd.Parameters.AddWithValue("@D" & i.ToString, id)
            Next
            chuoi1 += ")"
        End If

        Try
            cmd.CommandText = chuoi1
            cmd.Connection = con
            cmd.ExecuteNonQuery()
            MsgBox("Một bản ghi đã được cập nhật!")
        Catch ex As Exception
            MsgBox("Dữ liệu chưa hợp lệ!")
        End Try
        ' Refilling the same DataTable the grid is bound to updates the grid; this runs even when
        ' the command failed.
        ds.Clear()

        adta = New OleDbDataAdapter(msql, con)
        adta.Fill(ds, _bang)

        con.Close()
        cmd.Dispose()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim dong As DataGridViewRow = dluoi.Rows(dluoi.CurrentRow.Index)
        Dim id As String = dong.Cells(_sltruong + 1).Value.ToString()
        Dim chuoi1 As String
        ' An empty id means the row was never saved, so nothing is deleted.
        If id <> Nothing Then
            Dim cmd As New OleDbCommand
            Dim adta As New OleDbDataAdapter
            con = New OleDbConnection(_fdata)
            con.Open()
            chuoi1 = "delete from " & _bang & " where id=?"
            Try
                cmd = New OleDbCommand(chuoi1, con)
                cmd.Parameters.AddWithValue("@id", CLng(id))
                cmd.ExecuteNonQuery()
                MsgBox("Một bản ghi đã xóa!")
            Catch ex As Exception
                MsgBox("Dữ liệu chưa hợp lệ!")
            End Try
            ds.Clear()

            adta = New OleDbDataAdapter(msql, con)
            adta.Fill(ds, _bang)
            adta.Dispose()
            con.Close()
            cmd.Dispose()
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' " true " matches every row, which clears a previous filter.
        Dim dk As String = " true "
        If ldv.Text <> Nothing Then
            ' Single quotes are doubled for the filter expression; for example, A'B becomes
            ' dv='A''B'.
            dk = " dv='" & ldv.Text.Replace("'", "''") & "'"
        End If
        ds.Tables(_bang).DefaultView.RowFilter = dk
        dluoi.Refresh()
    End Sub
End Class
