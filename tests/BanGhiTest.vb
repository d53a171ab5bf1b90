' The record view of nhap: one record at a time, with its buttons and its unit code box.
Public Class BanGhiTest
    ''' <summary>
    ''' Moves through three records with the navigation buttons. At either end a button only warns
    ''' and the record shown stays, so the later asserts also prove the position was kept.
    ''' </summary>
    <Fact>
    Sub DiChuyenGiuaCacBanGhi()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8", "03,1,2,3"), Sub(f)
                                                                 f.Previous.PerformClick()
                                                                 f.Forward.PerformClick()
                                                                 Assert.Equal("02", f.dv.Text)
                                                                 ' Last jumps to 03, whose d1 of 1 fills TextBox1.
                                                                 f.Last.PerformClick()
                                                                 Assert.Equal("03", f.dv.Text)
                                                                 Assert.Equal("1", f.TextBox1.Text)
                                                                 ' Forward on the last record warns and stays on 03,
                                                                 ' so Previous then lands on 02.
                                                                 f.Forward.PerformClick()
                                                                 f.Previous.PerformClick()
                                                                 Assert.Equal("02", f.dv.Text)
                                                                 f.First.PerformClick()
                                                                 Assert.Equal("01", f.dv.Text)
                                                                 ' Only the two end warnings were shown, in the order
                                                                 ' they were met.
                                                                 Assert.Equal({"Bản ghi đầu!", "Bản ghi cuối!"}, HopThoai)
                                                             End Sub)
    End Sub

    ''' <summary>
    ''' Bthem blanks the boxes for a new record, and when one is pending it writes that record
    ''' first.
    ''' </summary>
    <Fact>
    Sub ThemGhiBanGhiDangChoRoiXoaTrang()
        Chay(TaoTep("01,12,3.5,7"), Sub(f)
                                         f.Bthem.PerformClick()
                                         ' Still one row: the first press, on the record read from
                                         ' the file, adds nothing.
                                         Assert.Equal(1L, Doc("select count(*) from hd"))
                                         ' Concatenating the boxes makes one check: the result is
                                         ' empty only if dv, Tid, the first and the last field box
                                         ' are all empty.
                                         Assert.Equal("", f.dv.Text & f.Tid.Text & f.TextBox1.Text & f.TextBox156.Text)
                                         f.dv.Text = "03"
                                         f.TextBox1.Text = "4"
                                         f.Bthem.PerformClick()
                                         ' The second press wrote the pending 03; SQLite hands d1
                                         ' back as a Double, hence 4.0.
                                         Assert.Equal(4.0, Doc("select d1 from hd where dv='03'"))
                                         Assert.Equal("", f.dv.Text & f.Tid.Text & f.TextBox1.Text & f.TextBox2.Text)
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Bghi on a record begun with Bthem inserts it and makes it the current record, shown again
    ''' from the file.
    ''' </summary>
    <Fact>
    Sub GhiBanGhiMoiThemVaoBang()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8"), Sub(f)
                                                     f.Bthem.PerformClick()
                                                     f.dv.Text = "03"
                                                     f.TextBox1.Text = "9"
                                                     f.Bghi.PerformClick()
                                                     Assert.Equal(9.0, Doc("select d1 from hd where dv='03'"))
                                                     ' d156 was never typed yet reads 0.0, and TextBox2
                                                     ' shows 0 below, so untyped fields end up as zero.
                                                     Assert.Equal(0.0, Doc("select d156 from hd where dv='03'"))
                                                     Assert.Equal("0", f.TextBox2.Text)
                                                     ' Tid shows the id the file gave the new row, read
                                                     ' back here to compare as text.
                                                     Assert.Equal(Doc("select id from hd where dv='03'").ToString(), f.Tid.Text)
                                                     ' The new record is the current one: < goes to the record before it.
                                                     f.Previous.PerformClick()
                                                     Assert.Equal("02", f.dv.Text)
                                                 End Sub)
    End Sub

    ''' <summary>
    ''' Bghi on an existing record updates its fields in place, here the first, two middle and the
    ''' last of the 156.
    ''' </summary>
    <Fact>
    Sub GhiBanGhiCoSanSuaMoiTruong()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8"), Sub(f)
                                                     f.Forward.PerformClick()
                                                     f.TextBox1.Text = "20"
                                                     f.TextBox124.Text = "1"
                                                     f.TextBox125.Text = "2"
                                                     f.TextBox156.Text = "30"
                                                     f.Bghi.PerformClick()
                                                     Assert.Equal(20.0, Doc("select d1 from hd where dv='02'"))
                                                     Assert.Equal(1.0, Doc("select d124 from hd where dv='02'"))
                                                     Assert.Equal(2.0, Doc("select d125 from hd where dv='02'"))
                                                     Assert.Equal(30.0, Doc("select d156 from hd where dv='02'"))
                                                     ' d3, given neither in TaoTep nor here, reads 0.0.
                                                     Assert.Equal(0.0, Doc("select d3 from hd where dv='02'"))
                                                     ' Record 01 keeps its d1 of 12: only the record
                                                     ' shown is updated.
                                                     Assert.Equal(12.0, Doc("select d1 from hd where dv='01'"))
                                                     Assert.Equal("20", f.TextBox1.Text)
                                                 End Sub)
    End Sub

    ''' <summary>
    ''' Bxoa deletes the record shown, reports it, and moves to the first record.
    ''' </summary>
    <Fact>
    Sub XoaBanGhiDangXemRoiVeBanGhiDau()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8"), Sub(f)
                                                     f.Last.PerformClick()
                                                     f.Bxoa.PerformClick()
                                                     Assert.Equal(0L, Doc("select count(*) from hd where dv='02'"))
                                                     Assert.Equal("01", f.dv.Text)
                                                     ' With only 01 left, Forward warns that it is the
                                                     ' last record, after the delete notice.
                                                     f.Forward.PerformClick()
                                                     Assert.Equal({"Một bản ghi đã bị xoá!", "Bản ghi cuối!"}, HopThoai)
                                                 End Sub)
    End Sub

    ''' <summary>
    ''' exitnow writes a record pending from Bthem before the form goes.
    ''' </summary>
    <Fact>
    Sub ThoatGhiBanGhiDangChoRoiDongForm()
        ' Kept outside the step so the form can be checked after Chay has returned.
        Dim form As nhap = Nothing
        Chay(TaoTep("01,12,3.5,7"), Sub(f)
                                         form = f
                                         f.Bthem.PerformClick()
                                         f.dv.Text = "02"
                                         f.TextBox2.Text = "6"
                                         f.exitnow.PerformClick()
                                     End Sub)
        Assert.True(form.IsDisposed)
        ' The record typed before exitnow is in the file with its d2 of 6.
        Assert.Equal(6.0, Doc("select d2 from hd where dv='02'"))
    End Sub

    ''' <summary>
    ''' Leaving dv checks its code against the unit list and against hd, and an empty code opens the
    ''' lookup dialog tracuu.
    ''' </summary>
    <Fact>
    Sub MaDonViKiemTraVaTraCuu()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8"), Sub(f)
                                                     ' 09 is not in the unit list, so Ltendv stays empty.
                                                     f.dv.Text = "09"
                                                     Assert.Equal("", f.Ltendv.Text)
                                                     ' Leaving the unknown code warns Nhập không đúng đơn
                                                     ' vị! and keeps the focus on dv.
                                                     f.TextBox1.Select()
                                                     Assert.Same(f.dv, f.ActiveControl)
                                                     ' 02 is a unit, so its name shows at once; it is
                                                     ' also already in hd, so leaving dv gives the second
                                                     ' warning.
                                                     f.dv.Text = "02"
                                                     Assert.Equal("Huyện Hai", f.Ltendv.Text)
                                                     f.TextBox1.Select()
                                                     Assert.Equal({"Nhập không đúng đơn vị!", "Đơn vị này đã nhập rồi!"}, HopThoai)
                                                     ' An empty code opens the lookup; closing it without a choice leaves dv empty.
                                                     f.dv.Select()
                                                     f.dv.Text = ""
                                                     f.TextBox1.Select()
                                                     Assert.Equal("", f.dv.Text)
                                                     ' The lookup is answered from the timer in Khung
                                                     ' while the form waits on the dialog.
                                                     ChonTracuu = Sub(t)
                                                                      ' OnCellDoubleClick is protected, so it is reached
                                                                      ' by reflection; it raises CellDoubleClick, which
                                                                      ' luoi_chon handles.
                                                                      Dim chon = GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                      ' Row 2 holds unit 03 here; luoi_chon reads Cells(0)
                                                                      ' of the current row whichever cell was clicked.
                                                                      t.luoi.CurrentCell = t.luoi.Rows(2).Cells(1)
                                                                      chon.Invoke(t.luoi, {New DataGridViewCellEventArgs(1, 2)})
                                                                  End Sub
                                                     f.dv.Select()
                                                     f.TextBox1.Select()
                                                     ' The code chosen in the dialog fills dv, and its
                                                     ' unit name shows.
                                                     Assert.Equal("03", f.dv.Text)
                                                     Assert.Equal("Huyện Ba", f.Ltendv.Text)
                                                 End Sub)
    End Sub

    ''' <summary>
    ''' Number boxes drop any key but digits and Backspace: from 1a.-2{BACKSPACE}3, the keys a, .
    ''' and - are refused and 2 is typed then erased, leaving 13.
    ''' </summary>
    <Fact>
    Sub OSoChiNhanChuSo()
        Chay(TaoTep("01,12,3.5,7"), Sub(f)
                                         ' SendKeys goes to the active window, so the form is
                                         ' activated and the box focused one tick before the keys
                                         ' are sent.
                                         f.Activate()
                                         f.TextBox1.Focus()
                                         f.TextBox1.Text = ""
                                     End Sub,
                                     Sub(f) SendKeys.Send("1a.-2{BACKSPACE}3"),
                                     Sub(f) Assert.Equal("13", f.TextBox1.Text))
    End Sub

    ''' <summary>
    ''' Down and Enter move the focus to the next field box, and Up moves it to the one before.
    ''' </summary>
    <Fact>
    Sub PhimXuongLenEnterChuyenTruong()
        Chay(TaoTep("01,12,3.5,7"), Sub(f)
                                         f.Activate()
                                         f.TextBox1.Focus()
                                     End Sub,
                                     Sub(f) SendKeys.Send("{DOWN}"),
                                     Sub(f)
                                         ' Each check waits a tick, by which time the message loop
                                         ' has handled the key sent before it.
                                         Assert.Same(f.TextBox2, f.ActiveControl)
                                         SendKeys.Send("{UP}")
                                     End Sub,
                                     Sub(f)
                                         Assert.Same(f.TextBox1, f.ActiveControl)
                                         SendKeys.Send("{ENTER}")
                                     End Sub,
                                     Sub(f) Assert.Same(f.TextBox2, f.ActiveControl))
    End Sub
End Class
