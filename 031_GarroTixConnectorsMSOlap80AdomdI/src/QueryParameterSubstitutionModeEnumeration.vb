''' <summary>
''' Implicit values from 0; the declaration order fixes each number.
''' </summary>
Public Enum QueryParameterSubstitutionModeEnumeration

  MdxParameterSubstituteSingle
  MdxParameterSubstituteAll
  MdxParameterSubstituteFromList
  MdxParameterSubstituteFromMDX
  MdxParameterSubstituteAdvanced
  ''' <summary>
  ''' The names the MDX substitution of QueryBase reads: one occurrence, every occurrence, and
  ''' a read-only or hidden parameter that replaces its occurrence as Unique does.
  ''' </summary>
  Unique = MdxParameterSubstituteSingle
  Common = MdxParameterSubstituteAll
  [ReadOnly] = 5
  Hidden = 6
End Enum
