/*
 * Numbering contracts: INumbers holds the last number, the yearly last number and the last
 * generation time; ITemplated rewrites a templated number in place.
 */
using System;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
    public interface INumbers
    {
        int LastNumber { get; set; }
        int YearLastNumber { get; set; }
        DateTime LastGenerationTime { get; set; }
    }
    
    public interface ITemplated
    {
        DateTime GenerationTime { set; } 
        bool Process(ref string templated_number);
    }
}
