/*
 * Source of the current time used by safe.DateTime.Now when assigned.
 */
using System;

namespace valvinia.bend.safe {

  public  interface ITimeProvider {
    System.DateTime Now();
  }
}
