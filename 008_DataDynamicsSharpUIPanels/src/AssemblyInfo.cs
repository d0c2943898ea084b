using System.Runtime.CompilerServices;

// The tests reach the panel's internal parts (the tab areas, the caption panel).
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Panels.Tests")]
