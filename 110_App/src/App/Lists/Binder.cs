/*
 * Base for views that switch by record type. Attach stores a value handler and a field handler,
 * and Bind, Push and SetReadOnly pass records and flags on to them. Bind then has RouteByType call
 * one of the two abstract hooks. Attach must come first, since every other method dereferences
 * both handlers.
 */
using System;
using App.Adapters2;
using App.Forms3;

namespace App.Lists
{
    /// <summary>
    /// Passes a record to the value handler and the field handler and switches the view by the record type.
    /// </summary>
    public abstract class Binder
    {
        protected IUnitHandler valueBinding;
        protected IFormCommands fieldBinder;


        public void Attach(IUnitHandler handler, IFormCommands commands)
        {
            this.valueBinding = handler;
            this.fieldBinder = commands;
        }

        public void Bind(IReportable2 record)
        {
            System.Type T = record.GetRecordType();
            this.valueBinding.Dispatch(record);
            this.fieldBinder.LoadRecord(record);
            RouteByType(T);
        }



        public void RouteByType(System.Type T)
        {

            // DetailDescriptor is tested first, so a type assignable to both goes to
            // ReadLastSequence. A type matching neither leaves the view as it was.
            if (typeof(DetailDescriptor).IsAssignableFrom(T))
            {
                ReadLastSequence();
                return;
            }
            if (typeof(FieldDescriptor).IsAssignableFrom(T))
            {
                GetExposureRecipients();
                return;
            }
        }

        public void Push(IReportable2 record)
        {
            if (typeof(DetailDescriptor).IsAssignableFrom(record.GetRecordType()))
            {
                this.valueBinding.Push((DetailDescriptor)record);
                return;
            }

            // A type matching neither descriptor saves nothing.
            if (typeof(FieldDescriptor).IsAssignableFrom(record.GetRecordType()))
            {
                this.fieldBinder.SaveValues((FieldDescriptor)record);
            }
        }

        public void SetReadOnly(bool value)
        {
            this.valueBinding.SetReadOnly(value);
            // The same flag is passed to SetEnabled unchanged.
            this.fieldBinder.SetEnabled(value);
        }

        public abstract void GetExposureRecipients();
        public abstract void ReadLastSequence();
    }
}
