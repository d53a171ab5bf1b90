Module bienchung
    ' Connection strings of the data file and of the common file that holds the unit list.
    Public _fdata As String
    Public _fchung As String
    ' The table being edited and its number of fields d1.._sltruong.
    Public _bang As String
    Public _sltruong As Integer
    ' The unit code chosen in the lookup dialog tracuu.
    Public _xgiatri As String

    ' b3.exe <data file> <common file> <table> <field count>
    Sub Main(ByVal thamso() As String)
        _fdata = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & thamso(0)
        _fchung = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & thamso(1)
        _bang = thamso(2)
        _sltruong = CInt(thamso(3))
        Application.Run(New nhap)
    End Sub

    ' The unit's name (tendv) in table bang of the file ketnoi whose code dv is giatri and where
    ' dieukien holds; "" when there is none.
    Public Function htracuu(ByVal giatri As String, ByVal ketnoi As String, ByVal bang As String, ByVal dieukien As String) As String
        Dim con As New OleDb.OleDbConnection(ketnoi)
        Dim cmd As New OleDb.OleDbCommand("select tendv from " & bang & " where dv=? and " & dieukien, con)
        cmd.Parameters.AddWithValue("@dv", giatri)
        con.Open()
        htracuu = Convert.ToString(cmd.ExecuteScalar())
        cmd.Dispose()
        con.Close()
    End Function
End Module
