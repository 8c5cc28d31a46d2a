''' <summary>
''' What every solution item answers: its type, id, tooltips, names, location and file.
''' BaseObject implements it; CPBaseCollection holds items of it.
''' </summary>
Public Interface IBaseObject
    Inherits IObjectType, IToolTip

    ReadOnly Property AssemblyName() As String
    ReadOnly Property ModuleName() As String
    ReadOnly Property IsValidDocument() As Boolean
    Property ItemName() As String
    Property ItemUniqueName() As String
    Property ItemDescription() As String
    Property ItemComments() As String
    Property ItemLocation() As String
    Property ItemFile() As String
    Property ItemOriginalName() As String
    Property ItemOriginalLocation() As String
    Property ItemOriginalFile() As String
    Property ShortName() As String
End Interface
