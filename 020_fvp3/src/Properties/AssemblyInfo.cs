using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("fvp3.Tests")]
