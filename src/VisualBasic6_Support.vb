Friend Module VisualBasic6_Support
    ''' <summary>
    ''' Readies what the VBLibrary replacement needs before a control runs. That replacement
    ''' keeps no global state, so there is nothing to ready.
    ''' </summary>
    Friend Sub EnsureVB6LibraryInitialization()
    End Sub
End Module
