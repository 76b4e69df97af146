// The Triangle stand-in in stubs/TriangleLibrary hands its work on to the triangulation here.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TriangleLibrary")]
