''' <summary>
''' The graph last created and its style classes, read by the styles and the property grid
''' wrappers.
''' </summary>
Friend Module base
    Friend graph As Graph
    Friend styleClassManager As cStyleClassManager
End Module
