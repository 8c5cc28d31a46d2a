''' <summary>
''' Names a parameter's value type. String 0, long 1, double 2 and logical operator 3 come from
''' position; boolean 4, date 5 and member 6 are set explicitly. The aliases only repeat these
''' codes. qp_boolean and qptBoolean take 4, and qptDate takes 5, from members declared further
''' down.
''' </summary>
Public Enum QueryParameterTypeEnumeration
  MdxParameterString
  MdxParameterLong
  MdxParameterDouble
  MdxParameterLogicalOperator

  ' Other names the parts use for the same types.
  [Double] = MdxParameterDouble
  IntegerOrLong = MdxParameterLong
  Logical = MdxParameterLogicalOperator
  LogicalOperator = MdxParameterLogicalOperator
  [Long] = MdxParameterLong
  PT_Integer = MdxParameterLong
  PT_Number = MdxParameterDouble
  PT_RealNumber = MdxParameterDouble
  PT_String = MdxParameterString
  ParameterIsaLogicalOperator = MdxParameterLogicalOperator
  ParameterIsaString = MdxParameterString
  RealNumber = MdxParameterDouble
  [String] = MdxParameterString
  StringExpression = MdxParameterString
  qp_boolean = ParameterIsaBoolean
  qp_numeric = MdxParameterDouble
  qp_string = MdxParameterString
  qptBoolean = ParameterIsaBoolean
  qptDate = ParameterIsaDate
  qptNumber = MdxParameterDouble
  qptNumericInteger = MdxParameterLong
  qptNumericLogical = MdxParameterLogicalOperator
  qptNumericReal = MdxParameterDouble
  qptString = MdxParameterString
  qptinteger = MdxParameterLong
  qptlogic = MdxParameterLogicalOperator
  qptnumeric = MdxParameterDouble
  ' Names with no existing meaning: each takes the next value.
  ParameterIsaBoolean = 4
  ParameterIsaDate = 5
  qp_member = 6
End Enum
