// Stand-in for the native entry points of the xpdf renderer that TorneTro's managed code calls
// (operator new/delete and the PDFDoc constructor/destructor), as managed code.
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace TorneTro
{
	/// <summary>
	/// Declared in the TorneTro namespace, so the calls Module1.X in TorneTro's classes bind here.
	/// </summary>
	internal static unsafe class Module1
	{
		// A page object; /Type /Pages (the page tree) does not count.
		private static readonly Regex PageObject = new Regex(@"/Type\s*/Page(?![A-Za-z0-9])");

		internal static void* @new(uint itemSizeInBytes)
		{
			return Marshal.AllocHGlobal((IntPtr)itemSizeInBytes).ToPointer();
		}

		internal static void delete(void* mem)
		{
			if (mem != null)
			{
				Marshal.FreeHGlobal((IntPtr)mem);
			}
		}

		/// <summary>
		/// Builds the document over the buffer, which the document then owns. The page count is the
		/// number of page objects the file states.
		/// </summary>
		internal static PDFDoc* PDFDoc_Construct(PDFDoc* thisObject, byte* buffer, int length)
		{
			string text = Encoding.GetEncoding(28591).GetString(buffer, length);
			Catalog* catalog = (Catalog*)@new((uint)sizeof(Catalog));
			catalog->numPages = PageObject.Matches(text).Count;
			thisObject->buffer = buffer;
			thisObject->length = length;
			thisObject->catalog = catalog;
			return thisObject;
		}

		internal static void PDFDoc_Destructor(PDFDoc* thisObject)
		{
			delete(thisObject->catalog);
			delete(thisObject->buffer);
			thisObject->catalog = null;
			thisObject->buffer = null;
		}
	}
}
