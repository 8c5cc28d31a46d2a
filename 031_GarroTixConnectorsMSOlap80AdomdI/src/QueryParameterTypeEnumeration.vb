''' <summary>
''' Implicit values from 0; the declaration order fixes each number.
''' </summary>
Public Enum QueryParameterTypeEnumeration
  MdxParameterString
  MdxParameterLong
  MdxParameterDouble
  MdxParameterLogicalOperator
End Enum
