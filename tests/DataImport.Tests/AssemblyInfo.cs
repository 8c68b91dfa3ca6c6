using Xunit;

// The program keeps its settings in static fields and DataImport.ini beside the host: tests run
// one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
