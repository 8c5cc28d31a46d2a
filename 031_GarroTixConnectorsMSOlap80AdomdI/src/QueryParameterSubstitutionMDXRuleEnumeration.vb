''' <summary>
''' Each rule picks either the unique name or the caption of an object, or a property or cell value.
''' Values follow declaration order from 0.
''' </summary>
Public Enum QueryParameterSubstitutionMDXRuleEnumeration

  ''' <summary>
  ''' This first rule is 0, so a variable of this type that is never set means dimension unique
  ''' name.
  ''' </summary>
  MdxParameterSubstitutionMDXRuleDimensionUniqueName
  MdxParameterSubstitutionMDXRuleDimensionCaption
  MdxParameterSubstitutionMDXRuleHierarchyUniqueName
  MdxParameterSubstitutionMDXRuleHierarchyCaption
  MdxParameterSubstitutionMDXRuleLevelUniqueName
  MdxParameterSubstitutionMDXRuleLevelCaption
  MdxParameterSubstitutionMDXRuleMemberUniqueName
  MdxParameterSubstitutionMDXRuleMemberCaption
  MdxParameterSubstitutionMDXRuleMeasureUniqueName
  MdxParameterSubstitutionMDXRuleMeasureCaption
  MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName
  MdxParameterSubstitutionMDXRuleMemberPropertyValue
  ''' <summary>
  ''' This is 12, the last code assigned by position.
  ''' </summary>
  MdxParameterSubstitutionMDXRuleCellValue

  ' Other names the parts use for the same rules.
  CellValue = MdxParameterSubstitutionMDXRuleCellValue
  ''' <summary>
  ''' Aliases reuse existing codes; for example, DimensionCaption is 1, and UniqueName and
  ''' qpsmdxrUName are both 6. Comparisons and Select Case therefore treat each alias and its target
  ''' as the same rule.
  ''' </summary>
  DimensionCaption = MdxParameterSubstitutionMDXRuleDimensionCaption
  DimensionName = MdxParameterSubstitutionMDXRuleDimensionUniqueName
  HierarchyCaption = MdxParameterSubstitutionMDXRuleHierarchyCaption
  HierarchyName = MdxParameterSubstitutionMDXRuleHierarchyUniqueName
  LevelCaption = MdxParameterSubstitutionMDXRuleLevelCaption
  LevelName = MdxParameterSubstitutionMDXRuleLevelUniqueName
  MeasureCaption = MdxParameterSubstitutionMDXRuleMeasureCaption
  MeasureName = MdxParameterSubstitutionMDXRuleMeasureUniqueName
  PropertyName = MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName
  PropertyValue = MdxParameterSubstitutionMDXRuleMemberPropertyValue
  UniqueName = MdxParameterSubstitutionMDXRuleMemberUniqueName
  qpsmdxrCaption = MdxParameterSubstitutionMDXRuleMemberCaption
  qpsmdxrPropertyValue = MdxParameterSubstitutionMDXRuleMemberPropertyValue
  qpsmdxrUName = MdxParameterSubstitutionMDXRuleMemberUniqueName
  qpsmdxrValue = MdxParameterSubstitutionMDXRuleCellValue
  ' Names with no existing meaning: each takes the next value.
  UnameCaption = 13
  ''' <summary>
  ''' The explicit codes 13 to 35 start right after CellValue. Inserting a rule above CellValue
  ''' would push it to 13 and make it equal to UnameCaption.
  ''' </summary>
  qpmds_displaysubstitutionifpresent = 14
  qpmdx_displayafterfirst = 15
  qpmdx_displaybeforelast = 16
  qpsmdx_displayafterkey = 17
  qpsmdx_displaybeforekey = 18
  qpsmdx_displaybeforenext = 19
  qpsmdx_displaynotfirst = 20
  qpsmdx_displayonlyiffirst = 21
  qpsmdx_displayonlyifresult = 22
  qpsmdx_displayonlyifsame = 23
  qpsmdx_displayonlyifunique = 24
  qpsmdx_displayonlykey = 25
  ''' <summary>
  ''' qpsmdx_none is 26, not 0, so a default value of this type does not mean none.
  ''' </summary>
  qpsmdx_none = 26
  qpsmdxrAlias = 27
  qpsmdxrDepth = 28
  qpsmdxrDescription = 29
  qpsmdxrHasMembers = 30
  qpsmdxrIsPlaceHolderMember = 31
  qpsmdxrLevelNumber = 32
  qpsmdxrName = 33
  qpsmdxrParent = 34
  ''' <summary>
  ''' This is 35, the highest code here; a following member with no value would take 36.
  ''' </summary>
  qpsmdxrUniqueKey = 35
End Enum
