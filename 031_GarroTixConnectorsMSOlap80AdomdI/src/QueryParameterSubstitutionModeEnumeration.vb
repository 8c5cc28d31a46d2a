''' <summary>
''' Implicit values from 0; the declaration order fixes each number.
''' </summary>
Public Enum QueryParameterSubstitutionModeEnumeration

  MdxParameterSubstituteSingle
  MdxParameterSubstituteAll
  MdxParameterSubstituteFromList
  MdxParameterSubstituteFromMDX
  MdxParameterSubstituteAdvanced
End Enum
