/*
 * Plain holder of three Guid fields, each defaulting to Guid.Empty.
 */
using System;

namespace Efrsb.Messages
{
    public class IdHolder
    {
        public Guid PrimaryId;
        public Guid SecondaryId;
        public Guid TertiaryId;
    }
}
