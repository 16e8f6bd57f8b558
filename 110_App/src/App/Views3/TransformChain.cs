/*
 * Joins two IValueConverter2 instances into one converter whose Convert passes the first
 * converter's result to the second.
 */
using App.CreditorDemands;
using System;
using System.Text;

namespace App.Views3
{
    public class TransformChain : IValueConverter2
    {
        public IValueConverter2 First;
        public IValueConverter2 Second;


        public TransformChain(IValueConverter2 first, IValueConverter2 second)
        {
            this.First = first;
            this.Second = second;
        }


        public object Convert(Object value)
        {
            return this.Second.Convert(this.First.Convert(value));
        }


        /// <summary>
        /// Returns the other converter when one is null and null when both are, so no chain holds a
        /// null member; callers may get null back.
        /// </summary>
        public static IValueConverter2 Compose(IValueConverter2 first, IValueConverter2 second)
        {
            if (first != null)
            {
                if (second != null)
                {
                    return new TransformChain(first, second);
                }

                return first;
            }

            return second;
        }

    }
}
