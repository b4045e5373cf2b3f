''' <summary>
''' Numeric codes identifying login, user activation and device activation operations.
''' </summary>
Public Enum LoginFunctions
    Login = 0
    ActivateUser = 1
    ActivateDevice = 2
End Enum
