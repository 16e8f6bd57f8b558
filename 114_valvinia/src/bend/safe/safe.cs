/*
 * Supplies the current time through a replaceable provider; while Provider is null, Now falls back
 * to the system clock.
 */
using System;

namespace valvinia.bend.safe
{
    public interface ITimeProvider
    {
        System.DateTime Now();
    }
    
    public static class DateTime
    {
        public static ITimeProvider Provider;
        
        public static System.DateTime Now => Provider == null ? System.DateTime.Now : Provider.Now();
    }
}
