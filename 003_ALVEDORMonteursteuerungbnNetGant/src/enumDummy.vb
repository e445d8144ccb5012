''' <summary>
''' Defines a single-member enumeration whose only value, dummy, equals zero.
''' </summary>
Public Enum enumDummy
    dummy = 0
End Enum
