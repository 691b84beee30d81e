Public Class AvvioTests

    Public Sub New()
        Ambiente.Prepara()
    End Sub

    <Fact>
    Public Sub AccessoAccettatoSoloConUtenteEPasswordGiusti()
        Assert.True(ControllaUsername("admin", "admin"))
        Assert.Equal("admin", Sicurezza.Username)
        Assert.False(ControllaUsername("admin", "sbagliata"))
        Assert.False(ControllaUsername("", ""))
    End Sub

    <Fact>
    Public Sub AggiornamentiVersioneSuDatabaseNuovoPortaAlLivello7()
        AggiornamentiVersione.Applica()
        AggiornamentiVersione.ApplicaPrimaLogin()
        Dim info = Ambiente.Leggi("Tares", "SELECT Versione, VersionePrimaLogin FROM DatabaseInfo")
        Assert.Equal(7L, CLng(info.Rows(0)("Versione")))
        Assert.Equal(7L, CLng(info.Rows(0)("VersionePrimaLogin")))
        Assert.Equal(1, Ambiente.Leggi("Tares", "SELECT * FROM WriteTest").Rows.Count)
        ' A second start finds level 7 and changes nothing.
        AggiornamentiVersione.Applica()
        Assert.Equal(1, Ambiente.Leggi("Tares", "SELECT * FROM DatabaseInfo").Rows.Count)
    End Sub

    <Fact>
    Public Sub RiepilogoDatiConTopSuComuni()
        Dichiarazioni.DB.ExecQry("INSERT INTO ENT_TARSUDenunce (CodiceDenuncia) VALUES ('D1')")
        Dichiarazioni.DB.ExecQry("INSERT INTO ENT_TARSUDenunce (CodiceDenuncia) VALUES ('D2')")
        Dim dt = TARSUGestionale.OttieniRiepilogoDati()
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(2L, CLng(dt.Rows(0)("NDenunce")))
        Assert.Equal(0L, CLng(dt.Rows(0)("NOggetti")))
    End Sub

End Class
