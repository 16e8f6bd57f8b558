/*
 * Declares three wide form-facing interfaces. Most of their members return a string, map one
 * string to another, push a string in, run a parameterless action, or answer a bool check. Values
 * cross the boundary only as string, bool or bool?, plus one int setter in IFieldMapper, so
 * implementers do their own parsing and formatting.
 */
namespace App.Contracts
{
    /// <summary>
    /// Getters, string-to-string queries, setters and parameterless Run actions are interleaved
    /// rather than grouped. The numeric suffix is each member's only identity, so implementers must
    /// match every slot by its exact name.
    /// </summary>
    public interface IFormFields
    {
        string GetText1();
        string GetText2();
        string Query1(string value);
        string Query2(string value);
        string Query3(string value);
        void SetText1(string value);
        void SetText2(string value);
        void SetText3(string value);
        void SetText4(string value);
        void SetText5(string value);
        void SetText6(string value);
        void SetText7(string value);
        void SetText8(string value);
        void SetText9(string value);
        void SetText10(string value);
        void SetText11(string value);
        string GetText3();
        /// <summary>
        /// Run1 through Run8 take and return nothing, so any input they use must already be held by
        /// the implementation.
        /// </summary>
        void Run1();
        string Query4(string value);
        string GetText4();
        void Run2();
        string Query5(string value);
        string Query6(string value);
        string Query7(string value);
        string Query8(string value);
        string Query9(string value);
        string Query10(string value);
        void SetText12(string value);
        string Query11(string value);
        string Query12(string value);
        string Query13(string value);
        string GetText5();
        string GetText6();
        string GetText7();
        bool Check1();
        string GetText8();
        string GetText9();
        void Run3();
        void Run4();
        string Query14(string value);
        bool Check2();
        void Run5();
        string GetText10();
        string Query15(string value);
        string Query16(string value);
        /// <summary>
        /// Check3 to Check11 share one shape, a string in and a bool out, so the compiler cannot
        /// catch a call routed to the wrong one.
        /// </summary>
        bool Check3(string value);
        bool Check4(string value);
        bool Check5(string value);
        bool Check6(string value);
        bool Check7(string value);
        bool Check8(string value);
        bool Check9(string value);
        bool Check10(string value);
        bool Check11(string value);
        string Query17(string value);
        string Query18(string value);
        string Query19(string value);
        string Query20(string value);
        string Query21(string value);
        bool Check12();
        void Run6();
        void Run7();
        string GetText11();
        string Query22(string value);
        void Run8();
        string GetText12();
        /// <summary>
        /// Check13 returns bool?, which allows a third result, null, besides true and false.
        /// Callers must handle null before reading .Value or casting to bool, because both throw
        /// when the result is null.
        /// </summary>
        bool? Check13(string value);
        void SetText13(string value);
    }

    /// <summary>
    /// IFieldMapper reuses the same naming scheme, but its GetTextN members are unrelated to the
    /// same-named members of IFormFields. A class implementing both interfaces needs explicit
    /// interface implementation wherever the two must return different things.
    /// </summary>
    public interface IFieldMapper
    {
        string GetText1();
        string GetText2();
        string GetText3();
        string MapField(string value);
        string GetText4();
        string GetText5();
        string GetText6();
        string GetText7();
        string GetText8();
        string GetText9();
        string GetText10();
        string GetText11();
        string GetText12();
        string GetText13();
        string GetText14();
        string GetText15();
        string GetText16();
        string GetText17();
        string GetText18();
        string GetText19();
        string GetText20();
        string GetText21();
        string GetText22();
        string GetText23();
        string GetText24();
        string GetText25();
        void Run1();
        void Run2();
        void Run3();
        void Run4();
        void Run5();
        void Run6();
        void Run7();
        void Run8();
        void Run9();
        string GetText26();
        string GetText27();
        /// <summary>
        /// Query1 and Query3 pair each string with its own flag and end with an optional extra that
        /// defaults to null, so positional calls must keep the string-then-flag order.
        /// </summary>
        string Query1(string first, bool firstFlag, string second, bool secondFlag, string extra = null);
        string Query2(string value, bool flag, string extra = null);
        string Query3(string first, bool firstFlag, string second, bool secondFlag, string extra = null);
        bool Check1(string value, string extra = null);
        /// <summary>
        /// When omitted, Query4's value defaults to an empty string, not null.
        /// </summary>
        string Query4(string value = "");
        string GetText28();
        string GetText29();
        string GetText30();
        string GetText31();
        string Query5(string value);
        string Query6(string value);
        string Query7(string value);
        string GetText32();
        string GetText33();
        void Run10();
        string GetText34();
        string GetText35();
        string GetText36();
        string GetText37();
        string GetText38();
        void SetText1(string value);
        string GetText39();
        string GetText40();
        void SetText2(string value);
        string GetText41();
        string Query8(string value);
        void SetText3(string value);
        /// <summary>
        /// SetNumber1 is the only member of these three interfaces that takes an int.
        /// </summary>
        void SetNumber1(int value);
        void SetText4(string value);
        string GetText42();
        void SetText5(string value);
        bool Check2();
        string Query9(string value);
        string GetText43();
        void SetText6(string value);
        void SetText7(string value);
        string GetText44();
        string GetText45();
        void Apply1(string first, string second);
        string Query10(string value);
    }

    /// <summary>
    /// IValidationRules mixes getters, setters, checks and Apply actions that take two or three
    /// strings.
    /// </summary>
    public interface IValidationRules
    {
        string GetText1();
        string Query1(string first, string second);
        string GetText2();
        /// <summary>
        /// Check1 and Check2 have identical signatures, so only the names tell the compiler which
        /// one is meant, and swapped arguments go unnoticed.
        /// </summary>
        bool Check1(string first, string second, bool flag, string extra);
        bool Check2(string first, string second, bool flag, string extra);
        bool Check3();
        void Apply1(string first, string second, string third);
        void Apply2(string first, string second);
        /// <summary>
        /// ValidateRule returns nothing, so an implementation can report a failure only by throwing
        /// or through state that the caller reads afterwards.
        /// </summary>
        void ValidateRule(string value);
        string GetText3();
        void SetText1(string value);
        void SetText2(string value);
        void Run1();
        string GetText4();
        string Query2(string value);
        void SetText3(string value);
        string GetText5();
        void SetText4(string value);
        void SetText5(string value);
        string GetText6();
        void Run2();
        void SetText6(string value);
        string GetText7();
        string GetText8();
        void Apply3(string first, string second);
        void SetText7(string value);
        void SetText8(string value);
        string Query3(string value);
        void SetText9(string value);
        bool Check4();
        string GetText9();
        void SetText10(string value);
    }
}
