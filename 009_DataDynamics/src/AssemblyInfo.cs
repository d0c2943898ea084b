using System.Runtime.CompilerServices;

// The control libraries built on this base use its internal style types.
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Input")]
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Panels")]
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Toolbars")]
[assembly: InternalsVisibleTo("DataDynamics.Tests")]
