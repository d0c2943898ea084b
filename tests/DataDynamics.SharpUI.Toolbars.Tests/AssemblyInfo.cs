using Xunit;

// Windows Forms on Mono drives one display connection: the tests, which make forms, run one at
// a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
