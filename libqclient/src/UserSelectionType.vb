''' <summary>
''' Possible outcomes of a user choice, including URL, domain and cancellation.
''' </summary>
Public Enum UserSelectionType
    OpenURL = 0
    WLURL = 1
    WLDomain = 2
    Cancelled = 3
End Enum
