// The duplicate-contact tool (034) reads its texts through this hidden string table.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DuplicateControl")]
