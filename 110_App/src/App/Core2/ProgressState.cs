/*
 * Holds progress display values and raises Changed after each property setter, passing itself as
 * both sender and arguments. Index wraps to zero when Cycle is on. Setting Caption first advances
 * Index when IncrementOnChange is set. The plain fields IsEnabled, Cycle and IncrementOnChange
 * raise no event.
 */
using System;
using System.Runtime.CompilerServices;

namespace App.Core2
{
    public class ProgressState : EventArgs
    {
        public event ItemHandler Changed;
        public bool IsEnabled;
        public bool Cycle;
        public bool IncrementOnChange;
        private string caption;
        private Priority style;
        private int index;
        private int count;
        private int selectedIndex;

        public ProgressState()
        {
            this.IsEnabled = false;
            this.Cycle = false;
            this.caption = string.Empty;
            this.style = Priority.Level0;
            this.index = 0;
            this.count = 0;
            // SelectedIndex starts at -1, outside any zero-based position.
            this.selectedIndex = -1;
        }

        public string Caption
        {
            get
            {
                return this.caption;
            }
            set
            {
                this.caption = value;
                if (this.IncrementOnChange) {
                    // Going through the Index setter applies Cycle wrapping, so Changed fires
                    // twice: once from Index, then once for Caption.
                    int current = this.Index;
                    this.Index = current + 1;
                }
                this.OnChanged();
            }
        }

        public int Index
        {
            get
            {
                return this.index;
            }
            set
            {
                this.index = value;
                // With Count 3, setting 3 or more stores 0; with Count 0, every non-negative value
                // becomes 0. Negative values are kept.
                if (this.Cycle && this.index >= this.Count) {
                    this.index = 0;
                }
                this.OnChanged();
            }
        }

        public int Count
        {
            get
            {
                return this.count;
            }
            set
            {
                this.count = value;
                this.OnChanged();
            }
        }

        private void OnChanged()
        {
            if (this.Changed != null)
            {
                this.Changed(this, this);
            }
        }

        public int SelectedIndex
        {
            get
            {
                return this.selectedIndex;
            }
            set
            {
                this.selectedIndex = value;
                this.OnChanged();
            }
        }

        public Priority Style
        {
            get
            {
                return this.style;
            }
            set
            {
                this.style = value;
                this.OnChanged();
            }
        }
    }
}
