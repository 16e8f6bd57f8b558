/*
 * Holds three double values copied from a ValueDataSet record, each starting at 0.
 */
using System;
using System.Xml.Serialization;
using System.Security;
using System.Windows.Forms;
using System.Xml.Schema;
using Microsoft.VisualBasic;
using log4net;
using CreditorRegistry;

namespace DataAccess
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordValues
    {
        public double FirstValue;

        public double SecondValue;

        public double ThirdValue;

        public RecordValues()
        {
            FirstValue = 0;
            SecondValue = 0;
            ThirdValue = 0;
        }

        public RecordValues(ValueDataSet.ValueRecord record) : this()
        {
            this.Load(record);
        }

        /// <summary>
        /// Copies only the columns that are not null, so a null column keeps the current value: 0
        /// on a new instance, or the value from an earlier Load when the instance is reused.
        /// </summary>
        public void Load(ValueDataSet.ValueRecord record)
        {
            if (!record.IsFirstValueNull())
            {
                FirstValue = Convert.ToDouble(record.FirstValue);
            }

            if (!record.IsSecondValueNull())
            {
                SecondValue = Convert.ToDouble(record.SecondValue);
            }

            if (!record.IsThirdValueNull())
            {
                ThirdValue = Convert.ToDouble(record.ThirdValue);
            }
        }
    }
}
