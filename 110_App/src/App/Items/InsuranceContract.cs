/*
 * An insurance contract sheet on InsurerForm; the constructor gives acho and Requisites the
 * numbers 76 and 77, the two entries in FieldIds.
 */
#pragma warning disable
namespace App.Items
{
    [global::Documents.Caption("Договор страхования", "Страховка")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class InsuranceContract : global::App.Calendar.Refresh.InsurerForm
    {
        
        /// <summary>
        /// Manager2.GetFieldIds appends these two right after the SRO numbers.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                76,
                77};
        
        public InsuranceContract() : 
                base(global::App.Resources.StringTable.eaQ(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eaq())
        {
            this.acho.a(76);
            this.Requisites.a(77);
        }
    }
}
