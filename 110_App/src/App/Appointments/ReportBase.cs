/*
 * Supplies shared helpers for report classes. TryFinish clears the output once the status source
 * validates, and the two name helpers build and strip names made from AppDirectory, an optional
 * group and a node name. ProgressEventArgs carries an integer progress value.
 */
using System;
using System.Windows.Forms;
using App.Elements;
using App.Resources;

namespace App.Appointments
{
    public class ConfigurationException : System.ApplicationException
    {
        public ConfigurationException(string message) : base(message)
        {
        }
    }

    public abstract class ReportBase
    {
        protected IStateControl Output;

        protected IComNode Target;

        protected IEventSource Status;

        protected bool TryFinish()
        {
            if (Status.Validate())
            {
                Output.Clear();
                return true;
            }

            return false;
        }

        /// <summary>
        /// Empty AppDirectory or group values are left out, and each kept segment is followed by
        /// the StringTable.BJ() string. With "app", "g" and node "n", the result is the starting
        /// text, then "app", BJ, "g", BJ, "n".
        /// </summary>
        protected string BuildFullName(IHierarchyNode node, string group)
        {
            string fullName = StringTable.ao();
            if (AppSettings2.Instance.AppDirectory != string.Empty)
            {
                fullName = fullName + AppSettings2.Instance.AppDirectory + StringTable.BJ();
            }

            if (group != string.Empty)
            {
                fullName = fullName + group + StringTable.BJ();
            }

            fullName += node.GetName();
            return fullName;
        }

        protected string StripPrefix(IHierarchyNode node, string path)
        {
            string result = node.GetName();
            var prefix = AppSettings2.Instance.AppDirectory + StringTable.BJ();
            // Only a path that begins with AppDirectory plus BJ is shortened, so "app" + BJ + "x"
            // gives "x". Any other path returns the node's own name.
            if (path.StartsWith(prefix))
            {
                result = path.Substring(prefix.Length, path.Length - prefix.Length);
            }

            return result;
        }


        protected ReportBase()
        {
        }
    }

    public class ProgressEventArgs : EventArgs
    {
        private int progress;
        public ProgressEventArgs(int which)
        {
            progress = which;
        }

        public int Progress
        {
            get { return progress; }
        }
    }
}
