Public Class fm_konfiguracja_bazy_tmp

End Class
