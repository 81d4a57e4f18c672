Namespace Global.Zallevia.Framework.BusinessLogic
    ''' <summary>
    ''' The culture string names and default texts of ApplicationServicesForm, which reads them as
    ''' BusinessLogic.cKey_*, and the entity of the applications.
    ''' </summary>
    Friend Module ApplicationServicesFormKeys
        Friend Const Application As String = "Applications"
        Friend Const cKey_ApplicationServicesForm As String = "ApplicationServicesForm"
        Friend Const cKey_ApplicationServicesFormButtons As String = "ApplicationServicesForm.Buttons"
        Friend Const cKey_ApplicationServicesFormOKButton As String = "OK"
        Friend Const cKey_ApplicationServicesFormCancelButton As String = "Cancel"
        Friend Const cKey_ApplicationServicesFormServiceColumn As String = "Service"
        Friend Const cKey_ApplicationServicesFormCategoryColumn As String = "Category"
        Friend Const cKey_ApplicationServicesFormRibbonColumn As String = "In Ribbon"
        Friend Const cKey_ApplicationServicesFormApplicationServicesFormText As String = "Application Services"
        Friend Const cKey_ApplicationServicesFormLimitTitle As String = "ApplicationServicesForm.Limit"
        ''' <summary>
        ''' {0} is the number of grid rows, the header row included.
        ''' </summary>
        Friend Const cKey_ApplicationServicesFormLimitText1 As String = "At most 98 services can be selected; the list holds {0} rows."
        Friend Const cKey_ApplicationServicesFormLimitText2 As String = "ApplicationServicesForm.LimitCaption"
    End Module
End Namespace
