Namespace Dialogs.MSOlap80.InteropAdomd

    ''' <summary>
    ''' Evaluates an arithmetic formula such as "(5)*(7)+2", throwing when it does not parse or
    ''' compute. DialogMeasureCalculateSimple tests a measure formula with it; the work is done by
    ''' the CalcEngine library.
    ''' </summary>
    Public Class SimpleMathEvaluator

        Private ReadOnly mvarEngine As New CalcEngine.CalcEngine

        Public Function EvaluateExpression(ByVal MyExpression As String) As Object
            Return mvarEngine.Evaluate(MyExpression)
        End Function

    End Class

End Namespace
