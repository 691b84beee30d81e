' Nests a four-member enumeration, ending with AltreCasistiche, inside the partial report class.
Partial Public Class ReportBonificaBancaDatiDenunceTarsu
    Public Enum Elaborazione2CasisticaReport
        SoggettoPresenteUnaVoltaDatiMetrici
        SoggettoPresentePiuVolteDatiMetrici
        SoggettoNonPresenteDatiMetrici
        AltreCasistiche
    End Enum
End Class
