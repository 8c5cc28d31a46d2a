''' <summary>
''' Each rule picks either the unique name or the caption of an object, or a property or cell value.
''' Values follow declaration order from 0.
''' </summary>
Public Enum QueryParameterSubstitutionMDXRuleEnumeration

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
  MdxParameterSubstitutionMDXRuleCellValue
End Enum
