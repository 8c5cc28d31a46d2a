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

  ' Other names the parts use for the same modes; the qpsm_ names follow the substitution combo's index.
  BuildListFromMdxQuery = MdxParameterSubstituteFromMDX
  MdxListFromList = MdxParameterSubstituteFromList
  MdxListFromMDX = MdxParameterSubstituteFromMDX
  MdxParameterList = MdxParameterSubstituteFromList
  MdxParameterSingle = MdxParameterSubstituteSingle
  MdxParameterStringMDX = MdxParameterSubstituteFromMDX
  ReplaceAllInstances = MdxParameterSubstituteAll
  ReplaceCurrentInstance = MdxParameterSubstituteSingle
  ReplaceThisInstanceOnly = MdxParameterSubstituteSingle
  SM_BuildListFromTheQuery = MdxParameterSubstituteFromMDX
  SM_ReplaceAllValues = MdxParameterSubstituteAll
  SM_ReplaceThisValueOnly = MdxParameterSubstituteSingle
  SM_SelectFromPredefinedList = MdxParameterSubstituteFromList
  SelectFromListofValues = MdxParameterSubstituteFromList
  SelectFromPredefinedList = MdxParameterSubstituteFromList
  qpsAll = MdxParameterSubstituteAll
  qpsAllFromList = MdxParameterSubstituteFromList
  qpsAllFromQuery = MdxParameterSubstituteFromMDX
  qpsInstance = MdxParameterSubstituteSingle
  qpsmAll = MdxParameterSubstituteAll
  qpsmList = MdxParameterSubstituteFromList
  qpsmMDX = MdxParameterSubstituteFromMDX
  qpsm_file = MdxParameterSubstituteAll
  qpsm_list = MdxParameterSubstituteFromList
  qpsm_mdx = MdxParameterSubstituteFromMDX
  qpsm_none = MdxParameterSubstituteSingle
  ' The select-parameter dialog's name of the single-instance mode ("Replace this instance only").
  qpsmSingleAll = MdxParameterSubstituteSingle
  ' Names with no existing meaning: each takes the next value.
  Ascendant = 7
  DescendantsAtLevel = 8
  EIDS_MdxSubstitutionModeMDX = 9
  EIDS_MdxSubstitutionModeRadioButtons = 10
  EnumeratedText = 11
  ManagedMDX = 12
  MdxParameterAllSingle = 13
  NameListSelection = 14
  ReplaceALLSelection = 15
  ReplaceMDX = 16
  ReplaceNameSingleSelection = 17
  RuleBased = 18
  SelectFromMeasuresPredefinedList = 19
  ServerSubstitution = 20
  UseMdxString = 21
  UserDefinedList = 22
  UserSelect = 23
  UserSelectOrValue = 24
  UserSelection_NO_ROLLUP = 25
  UserSelection_WITH_ROLLUP = 26
  all = 27
  mdx = 28
  qpsmDefinedList = 29
  qpsmQueryDefinedList = 30
  qpsmUserDefinedList = 32
  simple_match = 33
  within = 34
  ' The report parameter import names the default mode and the member property a value is matched by.
  [Default] = MdxParameterSubstituteSingle
  CaptionProperty = 35
  UniqueNameProperty = 36
  NameProperty = 37
End Enum
