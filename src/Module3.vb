''' <summary>
''' Shares one Public instance of Form3, created on the module's first use.
''' </summary>
Module module3
    Public F3 As New Form3
End Module
