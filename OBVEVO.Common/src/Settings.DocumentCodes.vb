''' <summary>
''' Codes of the document templates the financial-analysis generators are built from (a template's code is its number as a Guid, see
''' Util.ConvertLongToGuid); the numbers collide with no other template code.
''' </summary>
Partial Public Class Settings

    ''' <summary>Financial analysis of a legal entity.</summary>
    Public Shared ReadOnly FINANALIZ_CODE_2 As Guid = Util.ConvertLongToGuid(20101)

    ''' <summary>Conclusion on signs of fictitious bankruptcy.</summary>
    Public Shared ReadOnly FICTBANKRUPT As Guid = Util.ConvertLongToGuid(20102)

    ''' <summary>External management plan.</summary>
    Public Shared ReadOnly VUPLAN As Guid = Util.ConvertLongToGuid(20103)

End Class
