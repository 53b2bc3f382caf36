Public Class DataColumnTool

    ''' <summary>
    ''' The column types that DataTableTool writes bare, unquoted, into SQL text.
    ''' </summary>
    Public Class DataColumnDataType
        Public Shared ReadOnly TypeDecimal As Type = GetType(Decimal)
        Public Shared ReadOnly TypeDouble As Type = GetType(Double)
        Public Shared ReadOnly TypeInt16 As Type = GetType(Short)
        Public Shared ReadOnly TypeInt32 As Type = GetType(Integer)
    End Class

End Class
