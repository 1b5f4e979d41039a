using System.Runtime.CompilerServices;

// The tests reach the internal messaging service the way the container does.
[assembly: InternalsVisibleTo("TormevoClinicApp.Tests")]
