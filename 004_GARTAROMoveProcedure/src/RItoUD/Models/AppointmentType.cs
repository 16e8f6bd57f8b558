/*
 * Appointment kind codes; the numbers are non-contiguous, so each member keeps its explicit value.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
  enum AppointmentType
  {
    Action = 1,
    Assembly = 2,
    AssemblyNotification = 5,
    AssemblyProtocol = 6,
    AssemblyElrolor = 8,
    AssemblyResultFedresurse = 14,
    AssemblyDocs = 17,
    AssemblyReg = 18
  }
}
