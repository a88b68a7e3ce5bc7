using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyTitle("C1.Win.C1FlexGrid")]
[assembly: AssemblyProduct("C1FlexGrid")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: InternalsVisibleTo("C1FlexGrid.Tests")]
