Namespace Global.Configurazioni

    ''' <summary>
    ''' The archive of working-hour types: dtArchivio holds every record, and SaveTable writes it,
    ''' with its schema, to FileArchivio in the options' archive folder.
    ''' </summary>
    Public Class OrariConfigurazione
        Public ConfigurazioniSoftware As ConfigurazioniSoftware
        Public dtArchivio As New DataTable

        Public ReadOnly Property FileArchivio() As String
            Get
                Return IO.Path.Combine(ConfigurazioniSoftware.CurrentOptions.CartellaArchivi, "ArchivioOrari.xml")
            End Get
        End Property

        ''' <summary>
        ''' Reads the archive file unless the table is already loaded, and returns a live view of the
        ''' records in code order: those with a code (a row added for a new record has none until it
        ''' is saved) whose description contains Descrizione (all when it is empty), narrowed to the
        ''' default ones, to those with a residual, to those calculated in days or to those in hours
        ''' and minutes where the flags ask it.
        ''' </summary>
        Public Function Load(ByVal Descrizione As String, ByVal SoloDefault As Boolean, ByVal SoloResiduo As Boolean, ByVal SoloGiorni As Boolean, ByVal SoloOreMinuti As Boolean) As DataView
            If dtArchivio.Columns.Count = 0 Then dtArchivio.ReadXml(FileArchivio)

            Dim Filtri As New List(Of String) From {"Codice IS NOT NULL"}
            ' In a LIKE pattern the wildcards and brackets stand for themselves only inside brackets.
            If Descrizione.Length > 0 Then Filtri.Add("Descrizione LIKE '*" & String.Concat(Descrizione.Select(Function(c) If("*%[]".Contains(c), "[" & c & "]", If(c = "'"c, "''", c.ToString)))) & "*'")
            If SoloDefault Then Filtri.Add("HasDefault = True")
            If SoloResiduo Then Filtri.Add("HasResiduo = True")
            If SoloGiorni Then Filtri.Add("DefinisciGiorni = True")
            If SoloOreMinuti Then Filtri.Add("DefinisciGiorni = False")
            Return New DataView(dtArchivio, String.Join(" AND ", Filtri), "Codice", DataViewRowState.CurrentRows)
        End Function

        Public Sub SaveTable()
            dtArchivio.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>
        ''' The lowest code from 1 up that no record has.
        ''' </summary>
        Public Function GetFreeNumber() As Integer
            Dim Numero As Integer = 1
            Do While GetOrarioConfiguraRow(Numero) IsNot Nothing
                Numero += 1
            Loop
            Return Numero
        End Function

        Public Function GetOrarioConfiguraRow(ByVal Codice As Integer) As DataRow
            Return dtArchivio.Rows.Cast(Of DataRow).FirstOrDefault(Function(Riga) Riga("Codice").Equals(Codice))
        End Function
    End Class

End Namespace
