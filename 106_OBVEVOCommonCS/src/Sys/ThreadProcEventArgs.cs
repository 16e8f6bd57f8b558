/*
 * Observable progress state. Each setter of Message, Position, Count, ProcStep and State stores
 * its value and raises Change with this object as both sender and arguments. Position can advance
 * on each new message and wrap back to zero at Count.
 */
using System;

namespace OBVEVO.Common.CS.Sys
{
    // аргументы обработки загрузки
    public delegate void ChangeEventHandler(object sender, ThreadProcEventArgs e);
    public class ThreadProcEventArgs: EventArgs
    {
        private ChangeEventHandler change;
        public event ChangeEventHandler Change
        {
            add{change = (ChangeEventHandler)Delegate.Combine(change, value);}
            remove{change = (ChangeEventHandler)Delegate.Remove(change, value);}
        }

        public bool CanCanceled;
        public bool UseReversInc = false;
        public bool UseAutoInc = false;
        private string _Message = String.Empty;
        private State _State = State.StartProcess;
        private int _Position = 0;
        private int _Count = 0;
        /// <summary>
        /// ProcStep starts at -1 and keeps that value until it is set.
        /// </summary>
        private int _ProcStep = -1;

        public string Message
        {
            get{return this._Message;}
            set
            {
                this._Message = value;
                // With UseAutoInc, one message causes two notifications: Position's, which already
                // shows the new text, and then this one.
                if(this.UseAutoInc)
                    this.Position++;
                this.Invoked();
            }
        }
        public int Position
        {
            get{return this._Position;}
            set
            {
                this._Position = value;
                // The wrap happens before listeners are notified: with Count 5, setting 5 stores
                // 0. With Count 0, every non-negative value becomes 0.
                if((this.UseReversInc) && (this._Position >= this.Count))
                    this._Position = 0;
                this.Invoked();
            }
        }
        public int Count
        {
            get{return this._Count;}
            set
            {
                this._Count = value;
                this.Invoked();
            }
        }

        private void Invoked()
        {
            // Handlers run synchronously on the thread that called the setter, which may be the
            // worker thread.
            if(this.change != null)
                this.change(this, this);
        }

        public int ProcStep
        {
            get{return this._ProcStep;}
            set
            {
                this._ProcStep = value;
                this.Invoked();
            }
        }
        
        public State State
        {
            get{return this._State;}
            set
            {
                this._State = value;
                this.Invoked();
            }
        }
    }
}
