Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' ElementFunctions is 0, so an unassigned FunctionMode field holds it.
''' </summary>
Public Enum FunctionMode
   ElementFunctions
   ElementSelection 'Select Element
   MdxFunctions     'Function for MDx formula
   Measures
   Elements
End Enum
End Namespace
