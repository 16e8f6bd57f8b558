/*
 * COM-visible document stages from Draft to Archived, numbered 1 to 5.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public enum ViewState
    {
        Draft = 1,
        Review = 2,
        Approved = 3,
        Published = 4,
        Archived = 5,
    }
}
