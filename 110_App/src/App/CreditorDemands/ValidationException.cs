/*
 * Groups several SchemaValidationError instances under one message so that they can be thrown and
 * reported together.
 */
using System;
using System.Collections.Generic;

namespace App.CreditorDemands
{
    public class ValidationException : ApplicationException
    {
        public IEnumerable<SchemaValidationError> Errors { get; set; }

        public ValidationException(string message, IEnumerable<SchemaValidationError> errors)
            : base(message)
        {
            Errors = errors;
        }
    }
}
