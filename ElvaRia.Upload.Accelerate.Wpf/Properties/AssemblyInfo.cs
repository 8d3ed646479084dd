using System.Runtime.CompilerServices;

// The view-model controllers are internal; the C# tests drive them.
[assembly: InternalsVisibleTo("CsTests")]
