''' <summary>
''' Checks start-up and the name lookup. Main on TaoTep's files opens form nhap, titled and labelled
''' for its 156 fields and showing record 01 with its unit name, while htracuu is called directly on
''' the common file.
''' </summary>
Public Class KhoiDongTest
    <Fact>
    Sub MainMoFormVoiBanGhiDau()
        Chay(TaoTep("01,12,3.5,7", "02,5,6,8"), Sub(f)
                                                     Assert.Equal("Thống kê cấp huyện", f.Text)
                                                     Assert.Equal("D1", f.Label1.Text)
                                                     Assert.Equal("D156", f.Label156.Text)
                                                     Assert.Equal("01", f.dv.Text)
                                                     Assert.Equal("12", f.TextBox1.Text)
                                                     Assert.Equal("3.5", f.TextBox2.Text)
                                                     Assert.Equal("7", f.TextBox156.Text)
                                                     Assert.Equal("Huyện Một", f.Ltendv.Text)
                                                 End Sub)
    End Sub

    <Fact>
    Sub HtracuuTimTenTheoMaVaDieuKien()
        Dim chung As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & TaoTep()(1)
        Assert.Equal("Huyện Hai", htracuu("02", chung, "dv", "1=1"))
        Assert.Equal("", htracuu("09", chung, "dv", "1=1"))
        ' 02 exists, but the extra condition rules its name out.
        Assert.Equal("", htracuu("02", chung, "dv", "tendv like 'Xã%'"))
        ' The quoted code is bound to the ? parameter, so it is matched as text and finds no unit.
        Assert.Equal("", htracuu("' or '1'='1", chung, "dv", "1=1"))
    End Sub
End Class
