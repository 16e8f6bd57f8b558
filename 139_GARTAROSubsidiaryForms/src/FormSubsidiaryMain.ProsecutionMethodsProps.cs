namespace GARTARO.Subsidiary.Forms
{
    /// <summary>
    /// Methods from Client's JS
    /// </summary>
    partial class FormSubsidiaryMain
    {
        public string OpenClaimStatementFormActionProps() =>
            _controllerProsecution.OpenClaimStatementFormActionProps();
    }
}
