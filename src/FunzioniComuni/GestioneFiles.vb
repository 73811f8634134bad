Namespace Global.FunzioniComuni

    ''' <summary>
    ''' The suite's file functions, grouped under File.
    ''' </summary>
    Public Class GestioneFiles
        Public ReadOnly File As New FunzioniFile

        Public Class FunzioniFile
            Public Function TestaEsistenza(ByVal Percorso As String) As Boolean
                Return System.IO.File.Exists(Percorso)
            End Function
        End Class
    End Class

End Namespace
