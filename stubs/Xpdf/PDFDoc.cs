// Stand-in for the native xpdf document types (PDFDoc, Catalog) of the mixed-mode TorneTro assembly.
using System.Runtime.InteropServices;

/// <summary>
/// The loaded document: it owns the PDF bytes handed to its constructor and its catalog.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct PDFDoc
{
	internal byte* buffer;

	internal int length;

	internal Catalog* catalog;
}

/// <summary>
/// The page count sits at offset 12, where the native catalog keeps it.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 16)]
internal struct Catalog
{
	[FieldOffset(12)]
	internal int numPages;
}
