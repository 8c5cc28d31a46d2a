''' <summary>
''' Error info that adds an Update method to the base contract.
''' </summary>
Public Interface IErrorInfo
    Inherits IErrorInfoBase

    Sub Update()
End Interface
