/*
 * Errors starts empty, so IsValid is true until a message is added.
 */
using System.Collections.Generic;

namespace MIRENOR.API.Models
{
    public class ValidationResult
    {
        public List<string> Errors { get; set; } = new List<string>();
        public bool IsValid => Errors.Count == 0;
    }
}
