using Xunit;

// Several tests change the working folder, which LocalText and SheetParser use: run them one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
