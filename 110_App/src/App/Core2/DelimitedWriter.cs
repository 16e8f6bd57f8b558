/*
 * Writes separators between successive items into one or two StringBuilders. A caller invokes
 * WriteNext before appending each item; the first call only clears FirstPending. So appending a,
 * b, c yields "a" + sep + "b" + sep + "c".
 */
using System.Linq;

using System.Text;



namespace App.Core2;



public class DelimitedWriter

    {

        protected string Separator;

        protected StringBuilder Target;

        /// <summary>
        /// Optional mirror; it stays null with the two-argument constructor, so then only Target
        /// receives separators.
        /// </summary>
        protected StringBuilder SecondTarget;

        protected bool FirstPending;



        public DelimitedWriter(StringBuilder

        target,

        string separator)

        {

            Target = target;

            FirstPending = true;

            Separator = separator;

        }



        public DelimitedWriter(StringBuilder

        target,

        StringBuilder secondTarget,

        string separator)

        {

            Target = target;

            SecondTarget = secondTarget;

            FirstPending = true;

            Separator = separator;

        }



        public void WriteNext()

        {

            if (FirstPending)

            {

                FirstPending = false;

                return;

            }



            Target.Append(Separator);

            if (SecondTarget != null)

            {

                SecondTarget.Append(Separator);

            }

        }



        /// <summary>
        /// Stays true until the first WriteNext call, letting callers tell whether any item has
        /// been started.
        /// </summary>
        public bool IsFirstPending()

        {

            return FirstPending;

        }

    }
