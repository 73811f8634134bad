''' <summary>
''' Starts the window as the suite's menu does; the switch /ricerca stands for the menu's search
''' entry, which opens the search dialog first (RicercaDaMenu).
''' </summary>
Module Avvio
    Sub Main(ByVal Argomenti() As String)
        Application.Run(New Configura With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware, .RicercaDaMenu = Argomenti.Contains("/ricerca")})
    End Sub
End Module
