using Xunit;

// The controls share one WinForms message loop, which isn't to be driven from several threads.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
