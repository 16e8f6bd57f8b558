/*
 * Event arguments carrying two public flags, Succeeded and Completed, both false by default.
 */
using System;

namespace App.Core2
{
    public class ResultArgs : EventArgs
    {
        public bool Succeeded;
        public bool Completed;
        public ResultArgs() { }
        }
    }
