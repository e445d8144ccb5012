''' <summary>
''' The address list's interface for COM clients: full-text search, refresh, letter-salutation
''' placeholders and moving to the first address.
''' </summary>
Public Interface _Adressen
    Function SearchTextRech(ByVal sSearchExpression As String, ByVal nAddressRange As Adressen.enuAddressRange) As Boolean
    Function Refresh(ByVal nIndex As Integer) As Boolean
    Function RefreshZahlungsKondition(ByVal nIndex As Integer) As Boolean
    Function ReplaceBriefAnredeShortCut(ByVal sBriefAnrede As String, ByVal oAdresse As Adresse) As String
    Function MoveFirst() As Integer
End Interface
