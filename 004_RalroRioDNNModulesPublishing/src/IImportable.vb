''' <summary>
''' Imports one untyped item and returns an Int32 result.
''' </summary>
Public Interface IImportable
    Function Import(ByVal item As Object) As Int32
End Interface
