Public Class StartTests
    <Fact>
    Public Sub Start_ZBazaILogowaniem_OtwieraOknoZFiltrami()
        Dim f = Uruchom()
        Assert.Equal("Zalogowano: Kowalski Jan", f.pg_txt.Text)
        Assert.Equal(4310, Form1.Myconn.GTWersja)
        Assert.Equal(3, f.OpcMag.WszystkieID.Count) ' "dowolny" and the two warehouses
        f.Close()
    End Sub
End Class
