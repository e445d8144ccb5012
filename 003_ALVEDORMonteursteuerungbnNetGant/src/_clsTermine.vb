''' <summary>
''' The appointment list's interface for COM clients: saving an appointment in its forms, finding
''' the copied appointments of a series, and releasing the list.
''' </summary>
Public Interface _clsTermine
    Function Save(ByRef objTermin As clsTermin) As Boolean
    Function SaveSerie(ByRef objTermin As clsTermin) As Boolean
    Function SaveAnzeige(ByRef objTermin As clsTermin) As Boolean
    Function SaveAnzeigeGantt(ByRef objTermin As clsTermin) As Boolean
    Function FindTerminSerieUpdatekopierteTermine(ByRef TerminSerienID As Integer, ByVal datum As Date) As Boolean
    Sub Dispose()
End Interface
