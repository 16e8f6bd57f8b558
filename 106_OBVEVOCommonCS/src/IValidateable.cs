/*
 * Contract for objects that accept a validation event handler and validate their controls against
 * a ValidationContext.
 */
using System;
using System.Windows.Forms;

namespace OBVEVO.Common.CS
{
  public interface IValidateable
  {
    void InitializeValidation(EventHandler handler);
		void ValidateControls( ValidationContext context );
  }
}
