''' <summary>
''' Values are implicit, starting at 0 with the string expression. Reordering changes the number of
''' every later member.
''' </summary>
Public Enum QueryParameterItemTypeEnumeration
  MdxParameterItemStringExpression
  MdxParameterItemServerName
  MdxParameterItemDatabaseName
  MdxParameterItemCubeName
  MdxParameterItemDimensionUniqueName
  MdxParameterItemHierarchyUniqueName
  MdxParameterItemLevelUniqueName
  MdxParameterItemMemberUniqueName
  MdxParameterItemChildMemberUniqueName
  MdxParameterItemMeasureUniqueName
  MdxParameterItemMemberPropertyUniqueName
  MdxParameterItemMemberPropertyValue
  MdxParameterItemServerSetUniqueName
  MdxParameterItemFunctionName
End Enum
