using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// CMain names the running instance (event handle, pipe) after this GUID.
[assembly: Guid("3c1f6a52-7d0e-4b8a-9f21-5e6d8b4c2a17")]
[assembly: InternalsVisibleTo("Host.Tests")]
