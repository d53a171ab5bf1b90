' The list panel thung of nhap: the grid dluoi and its buttons.
Public Class DanhSachTest
    ' Opens the panel as a click does; what leaving dv said is left out.
    Private Shared Function MoDanhSach(ByVal f As nhap) As DataGridView
        Bam(f.Bshowdata)
        HopThoai.Clear()
        Return f.dluoi
    End Function

    ' Types text into cell (cot, dong) as a user does: the cell is chosen and edited in place.
    Private Shared Sub Go(ByVal g As DataGridView, ByVal dong As Integer, ByVal cot As Integer, ByVal text As String)
        ' Choosing the cell first makes it the one BeginEdit opens; True selects all its text,
        ' which the next line replaces.
        g.CurrentCell = g.Rows(dong).Cells(cot)
        g.BeginEdit(True)
        ' The text stays in the editing control until the edit ends, which Bam does by taking the
        ' focus.
        g.EditingControl.Text = text
    End Sub

    ' The panel's own messages. Under Mono the focus goes back to dv after each message, so the
    ' next click leaves dv again and repeats its warning, which is left out here.
    Private Shared Function ThongBao() As String()
        ' Every copy of the dv warning is dropped, wherever it falls among the panel's messages.
        Return HopThoai.Where(Function(m) m <> "Đơn vị này đã nhập rồi!").ToArray()
    End Function

    ' Clicks a button of the panel: it takes the focus, which ends the edit in the grid.
    Private Shared Sub Bam(ByVal nut As Button)
        nut.Select()
        nut.PerformClick()
    End Sub

    ''' <summary>
    ''' Bshowdata shows panel thung with every record in dluoi.
    ''' </summary>
    <Fact>
    Sub DanhSachHienMoiBanGhi()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 Dim g = MoDanhSach(f)
                                                                 Assert.True(f.thung.Visible)
                                                                 ' Three records plus the grid's empty row for adding
                                                                 ' one give 4.
                                                                 Assert.Equal(4, g.Rows.Count)
                                                                 Assert.Equal("02", g.Rows(1).Cells(0).Value)
                                                                 Assert.True(g.Columns(0).Frozen)
                                                                 ' dv, then d1 to d156 at indexes 1 to 156, put id at
                                                                 ' 157, where it cannot be edited.
                                                                 Assert.Equal("id", g.Columns(157).Name)
                                                                 Assert.True(g.Columns(157).ReadOnly)
                                                             End Sub)
    End Sub

    ''' <summary>
    ''' Button1 filters the grid by the code in ldv; an empty code shows all records again.
    ''' </summary>
    <Fact>
    Sub LocTheoMaDonVi()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 Dim g = MoDanhSach(f)
                                                                 f.ldv.Select()
                                                                 f.ldv.Text = "02"
                                                                 Bam(f.Button1)
                                                                 ' One matching record and the empty new row.
                                                                 Assert.Equal(2, g.Rows.Count)
                                                                 Assert.Equal("02", g.Rows(0).Cells(0).Value)
                                                                 f.ldv.Text = ""
                                                                 Bam(f.Button1)
                                                                 Assert.Equal(4, g.Rows.Count)
                                                             End Sub)
    End Sub

    ''' <summary>
    ''' Button2 writes the grid's edits to the file and reports each outcome.
    ''' </summary>
    <Fact>
    Sub GhiLaiDongCapNhatHoacBaoLoi()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 Dim g = MoDanhSach(f)
                                                                 Go(g, 1, 1, "50")
                                                                 Bam(f.Button2)
                                                                 Assert.Equal(50.0, Doc("select d1 from hd where dv='02'"))
                                                                 ' The grid keeps all 4 rows after the write.
                                                                 Assert.Equal(4, g.Rows.Count)
                                                                 ' The trigger is made on the file through its own
                                                                 ' connection and aborts every later update of hd.
                                                                 LenhDuLieu("create trigger cam before update on hd begin select raise(abort, 'cam'); end")
                                                                 Go(g, 0, 1, "60")
                                                                 Bam(f.Button2)
                                                                 ' The refused write leaves 01 at 12 and gives Dữ
                                                                 ' liệu chưa hợp lệ! after the earlier success
                                                                 ' notice.
                                                                 Assert.Equal(12.0, Doc("select d1 from hd where dv='01'"))
                                                                 Assert.Equal({"Một bản ghi đã được cập nhật!", "Dữ liệu chưa hợp lệ!"}, ThongBao())
                                                             End Sub)
    End Sub

    ''' <summary>
    ''' A row typed into the grid's empty last row is inserted by Button2.
    ''' </summary>
    <Fact>
    Sub GhiLaiDongMoiThemVaoBang()
        Chay(TaoTep("01,12,3.5,7"), Sub(f)
                                         Dim g = MoDanhSach(f)
                                         ' With one record, row 1 is the empty new row; dv is
                                         ' typed first, then d1.
                                         Go(g, 1, 0, "04")
                                         Go(g, 1, 1, "7")
                                         Bam(f.Button2)
                                         Assert.Equal(7.0, Doc("select d1 from hd where dv='04'"))
                                         ' d2, left blank in the new row, reads 0.0, not NULL.
                                         Assert.Equal(0.0, Doc("select d2 from hd where dv='04'"))
                                         Assert.Equal(2L, Doc("select count(*) from hd"))
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Button3 deletes the record of the current row, from the file and from the grid.
    ''' </summary>
    <Fact>
    Sub XoaDongDangChon()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 Dim g = MoDanhSach(f)
                                                                 g.CurrentCell = g.Rows(1).Cells(0)
                                                                 Bam(f.Button3)
                                                                 Assert.Equal(0L, Doc("select count(*) from hd where dv='02'"))
                                                                 ' Three records and the new row drop to two records
                                                                 ' and the new row, 3 in all.
                                                                 Assert.Equal(3, g.Rows.Count)
                                                                 Assert.Equal({"Một bản ghi đã xóa!"}, ThongBao())
                                                             End Sub)
    End Sub

    ''' <summary>
    ''' bthungt hides the panel and shows, in the record view, the record of the chosen row, here
    ''' the only one the filter left.
    ''' </summary>
    <Fact>
    Sub QuayLaiHienDongDaChonKhiDangLoc()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 Dim g = MoDanhSach(f)
                                                                 f.ldv.Select()
                                                                 f.ldv.Text = "03"
                                                                 Bam(f.Button1)
                                                                 g.CurrentCell = g.Rows(0).Cells(0)
                                                                 Bam(f.bthungt)
                                                                 Assert.False(f.thung.Visible)
                                                                 ' The fields of record 03 show, so the row is found
                                                                 ' by its record and not by its position among all
                                                                 ' records.
                                                                 Assert.Equal("03", f.dv.Text)
                                                                 Assert.Equal("1", f.TextBox1.Text)
                                                             End Sub)
    End Sub
End Class
