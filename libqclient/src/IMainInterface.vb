''' <summary>
''' Contract for starting with a BeldaZoData tree and launching a program path.
''' </summary>
Public Interface IMainInterface
    Sub Start(ByRef oBeldaZoData As BeldaZoTree.BeldaZoData)
    Sub ShellProgram(ByRef Path As String)
End Interface
