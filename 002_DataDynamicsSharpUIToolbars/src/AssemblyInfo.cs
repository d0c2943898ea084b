using System.Runtime.CompilerServices;

// The tests drive the bars through the manager's internal layout and key handling.
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Toolbars.Tests")]
