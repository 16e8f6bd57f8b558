/*
 * Field-only attribute that adds a numeric id to ElementAttribute's name and placeholder, storing
 * it in ExtraValue. Many fields here pass 0 and get their number from SetOwner instead.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Reporting2
{
    [AttributeUsage(AttributeTargets.Field)]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class FormFieldAttribute : App.Appointments.ElementAttribute
    {
        public FormFieldAttribute(long id, string name, string placeholder)
            : base(name, placeholder)
        {
            this.ExtraValue = id;
        }
    }
}
