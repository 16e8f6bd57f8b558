/*
 * Exposes the worker properties dialog's save, save-and-continue, close and address-sync actions
 * as ICommand objects bound to one WorkerPropsViewModel. Each command is created on the first read
 * of its property and cached in a backing field, so later reads return the same instance. Saving
 * goes through the view model's SaveWorker, and what follows depends on its boolean result.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using GARTARO.Data.CS.DebtorWorkers.WorkerProps;
using System.Windows.Input;

namespace GARTARO.Data.CS.DebtorWorkers.Commands
{
    public class WorkerPropsCommands
    {
        private WorkerPropsViewModel _viewModel;
        public WorkerPropsCommands(WorkerPropsViewModel viewModel)
        {
            _viewModel = viewModel;
        }

        private ICommand _accept;
        private ICommand _close;
        private ICommand _isEqualAddressChange;
        private ICommand _acceptAndContinue;

        public ICommand Accept
        {
            get
            {
                if (_accept == null)
                {
                    _accept = new Command(
                        delegate (object p)
                        {
                            // On false the window stays open and DialogResult is left unchanged.
                            // On true, OK is set before Close so whoever opened the dialog can
                            // read it.
                            if (_viewModel.SaveWorker())
                            {
                                 _viewModel.CurrentWindow.DialogResult = System.Windows.Forms.DialogResult.OK;
                                _viewModel.Close();
                            }
                               
                        }
                    );
                }
                return _accept;
            }
        }

        public ICommand AcceptAndContinue
        {
            get
            {
                if (_acceptAndContinue == null)
                {
                    _acceptAndContinue = new Command(
                        delegate (object p)
                        {      
                            // After a successful save this calls CreateWorker on the view model
                            // instead of closing, so the dialog stays open. Nothing happens when
                            // the save returns false.
                            if (_viewModel.SaveWorker())
                            {
                                _viewModel.CreateWorker();                              
                            }
                        }
                    );
                }
                return _acceptAndContinue;
            }
        }

        public ICommand Close
        {
            get
            {
                if (_close == null)
                {
                    _close = new Command(
                        delegate (object p)
                        {           
                            _viewModel.Close();
                        });
                }
                return _close;
            }
        }

        public ICommand IsEqualAddressChange
        {
            get
            {
                if (_isEqualAddressChange == null)
                {
                    _isEqualAddressChange = new Command(
                        delegate (object p)
                        {
                            // p must be a boxed bool; the unboxing cast throws for null or any
                            // other type. On false, a new Address is built from the four text
                            // fields of the current address. RegionId is not copied, but WorkerBO
                            // recomputes it from Region on save.
                            if (!(bool)p)
                            {
                                _viewModel.PostAddress = null;
                                _viewModel.PostAddress = new Address()
                                {
                                    PostIndex = _viewModel.Model.CurrentAddress.PostIndex,
                                    Region = _viewModel.Model.CurrentAddress.Region,
                                    City = _viewModel.Model.CurrentAddress.City,
                                    Street = _viewModel.Model.CurrentAddress.Street
                                };
                            }
                            else
                            {
                                // On true, the model's current address object itself is assigned
                                // to PostAddress rather than a field-by-field copy.
                                _viewModel.PostAddress = _viewModel.Model.CurrentAddress;
                            }
                        });
                }
                return _isEqualAddressChange;
            }
        }

    }
}
