/*
 * Collects error messages; the result is valid only while the list stays empty.
 */
using System.Collections.Generic;

namespace MIRENOR.API.Models;

public class ValidationResult
{
    public bool IsValid => Errors.Count == 0;

    public List<string> Errors { get; set; } = new();
}
