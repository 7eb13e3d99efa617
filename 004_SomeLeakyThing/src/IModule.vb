''' <summary>
''' Contract for looking up a form, returned as Object, by name.
''' </summary>
Public Interface IModule
    Function GetForm(ByVal sName As String) As Object
End Interface
