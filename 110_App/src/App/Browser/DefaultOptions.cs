/*
 * Section options type that adds no members to SectionOptions.
 */
using System.CodeDom.Compiler;
using Newtonsoft.Json;

namespace App.Browser;

public class DefaultOptions : global::Reports2.SectionOptions
{
}
