' What the tests share: data files made from the shipped schema, Sub Main run with them, and the
' modal dialogs (MsgBox, tracuu) answered by a timer while the code under test waits on them.
Module Khung
    ' The messages of the MsgBoxes met since the test began, in order.
    Public HopThoai As New List(Of String)
    ' What to do with the lookup dialog tracuu when it opens; Nothing closes it without a choice.
    Public ChonTracuu As Action(Of tracuu)
    Public TepDuLieu As String
    Private WithEvents DongHop As New Timer With {.Interval = 50}

    Private Sub Lenh(ByVal tep As String, ByVal sql As String)
        Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & tep)
            con.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Runs sql on the data file of the running test.
    Public Sub LenhDuLieu(ByVal sql As String)
        Lenh(TepDuLieu, sql)
    End Sub

    ' Reads one value from the data file of the running test.
    Public Function Doc(ByVal sql As String) As Object
        Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & TepDuLieu)
            con.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(sql, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Makes a data file with table hd holding the rows "dv,d1,d2,d156" given, and a common file with
    ' units 01 to 03; returns the command line of Sub Main for them.
    Public Function TaoTep(ByVal ParamArray dong() As String) As String()
        Dim thuMuc As String = IO.Path.Combine(IO.Path.GetTempPath(), "b3-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(thuMuc)
        TepDuLieu = IO.Path.Combine(thuMuc, "data.db")
        Dim chung As String = IO.Path.Combine(thuMuc, "chung.db")
        Lenh(TepDuLieu, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hd.sql")))
        Lenh(chung, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "chung.sql")))
        Lenh(chung, "insert into dv values ('01','Huyện Một'),('02','Huyện Hai'),('03','Huyện Ba')")
        For Each d As String In dong
            Dim o() As String = d.Split(","c)
            Lenh(TepDuLieu, "insert into hd (dv,d1,d2,d156) values ('" & o(0) & "'," & o(1) & "," & o(2) & "," & o(3) & ")")
        Next
        HopThoai.Clear()
        ChonTracuu = Nothing
        Return {TepDuLieu, chung, "hd", "156"}
    End Function

    ' Runs Sub Main on the files of TaoTep and does each step on the form once it is shown, one
    ' step a tick, so that the program's own message loop handles what a step leaves queued
    ' (keys sent, say) before the next; then the form is closed unless a step closed it. What a
    ' step throws is thrown again here.
    Public Sub Chay(ByVal thamso() As String, ByVal ParamArray buoc() As Action(Of nhap))
        Dim loi As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim k As Integer = 0
        Dim nhip As New Timer With {.Interval = 100}
        AddHandler nhip.Tick, Sub()
                                  nhip.Stop()
                                  Dim f As nhap = CType(Application.OpenForms("nhap"), nhap)
                                  Try
                                      buoc(k)(f)
                                      k += 1
                                  Catch ex As Exception
                                      loi = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                      k = buoc.Length
                                  End Try
                                  If k < buoc.Length Then
                                      nhip.Start()
                                  ElseIf Not f.IsDisposed Then
                                      f.Close()
                                  End If
                              End Sub
        nhip.Start()
        DongHop.Start()
        Try
            bienchung.Main(thamso)
        Finally
            DongHop.Stop()
            nhip.Dispose()
        End Try
        If loi IsNot Nothing Then loi.Throw()
    End Sub

    Private Sub DongHop_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles DongHop.Tick
        For Each f As Form In Application.OpenForms
            If TypeOf f Is tracuu Then
                If ChonTracuu IsNot Nothing AndAlso f.Visible Then ChonTracuu(CType(f, tracuu)) Else f.Close()
                Exit Sub
            End If
            Dim truong = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If truong IsNot Nothing Then
                HopThoai.Add(CStr(truong.GetValue(f)))
                f.Close()
                Exit Sub
            End If
        Next
    End Sub
End Module
