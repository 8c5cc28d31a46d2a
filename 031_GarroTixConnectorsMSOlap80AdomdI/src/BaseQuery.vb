' Query object with no members of its own; it inherits all behaviour from BaseObject.
Imports GarroTixAdomdServer2000.Constants
Imports GarroTixAdomdServer2000.Constants.Styles
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Strings
Public Class BaseQuery
  Inherits BaseObject

End Class
