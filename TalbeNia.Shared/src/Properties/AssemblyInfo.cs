using System.Runtime.CompilerServices;

// The tests reach internal classes such as SheetParser.
[assembly: InternalsVisibleTo("TalbeNia.Tests")]
