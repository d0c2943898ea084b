using System.Runtime.CompilerServices;

// The tests reach the controls' internal parts (the mask, the calendar's value, the engine).
[assembly: InternalsVisibleTo("DataDynamics.SharpUI.Input.Tests")]
