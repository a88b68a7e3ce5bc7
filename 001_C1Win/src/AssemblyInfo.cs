using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyTitle("C1.Win.C1Chart")]
[assembly: AssemblyProduct("C1Chart")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: InternalsVisibleTo("C1.Win.C1FlexGrid")]
[assembly: InternalsVisibleTo("C1Chart.Tests")]
