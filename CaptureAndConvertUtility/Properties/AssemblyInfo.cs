using System.Runtime.CompilerServices;

// The shared C# test project drives the worker's internal job classes.
[assembly: InternalsVisibleTo("CsTests")]
