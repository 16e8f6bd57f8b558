/*
 * Holds one COM object together with the culture used for its late-bound calls, and reads members
 * by name through Type.InvokeMember with BindingFlags.GetProperty. The three getters differ only
 * in the arguments they pass. The spreadsheet wrappers here build on it and pass Culture to the
 * wrappers they create.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;

namespace App.Import2
{
    /// <summary>
    /// Late-bound wrapper around a COM object.
    /// </summary>
    public class ComObjectWrapper : IDisposable
    {
        public CultureInfo Culture;
        public object ComObject;
        public Type ComType;

        public ComObjectWrapper(CultureInfo culture, object comObject)
        {
            Culture = culture;
            ComObject = comObject;
            // A null comObject makes GetType throw, so a wrapper always has a target when built.
            ComType = ComObject.GetType();
        }

        public void Dispose()
        {
            // Releases this wrapper's reference once and nulls the field, so a second Dispose does
            // nothing. Members called afterwards invoke on a null target and fail.
            if (ComObject != null)
            {
                Marshal.ReleaseComObject(ComObject);
                ComObject = null;
            }
        }

        public object GetProperty(string name)
        {
            return ComType.InvokeMember(name, BindingFlags.GetProperty, null, ComObject, null, Culture);
        }

        public object GetPropertyWithArg(string name, object arg)
        {
            return ComType.InvokeMember(name, BindingFlags.GetProperty, null, ComObject, new object[] { arg }, Culture);
        }

        public object GetPropertyWithArgs(string name, object[] args)
        {
            return ComType.InvokeMember(name, BindingFlags.GetProperty, null, ComObject, args, Culture);
        }
    }
}
