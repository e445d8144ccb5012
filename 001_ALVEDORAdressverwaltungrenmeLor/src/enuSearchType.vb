''' <summary>
''' Chooses whether Exists searches the loaded list or queries the database.
''' </summary>
Public Enum enuSearchType

    SearchDatabase = 0
    SearchArray = 1

End Enum
