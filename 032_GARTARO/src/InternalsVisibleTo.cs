// The tests drive the bank-statement import through its own internal classes, as its window joins them.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GARTARO.Data.CS.Tests")]
