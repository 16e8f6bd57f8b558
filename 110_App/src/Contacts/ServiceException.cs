/*
 * Event arguments that carry an exception together with a text detail about it.
 */
using System;

using App.CreditorDemands;

namespace Contacts
{
  public class ServiceException : ExceptionEventArgs
  {
    public string Detail { get; set; }

    public ServiceException(string detail, Exception error)
      : base(error)
    {
      this.Detail = detail;
      this.Error = error;
    }
  }
}
