// Stand-in for the xpdf page rendering (SplashOutputDev/SplashBitmap) behind PTGPDFRasterize.RenderPage: a plain white page.
using System;
using System.Drawing;
using System.Reflection;
using System.Reflection.Emit;

namespace TorneTro
{
	public static class PTGPDFRasterizeRender
	{
		// Reads the private document pointer; FieldInfo.GetValue returns a wrong pointer under Mono.
		private static readonly Func<PTGPDFRasterize, IntPtr> GetDocument = CreateDocumentReader();

		private static Func<PTGPDFRasterize, IntPtr> CreateDocumentReader()
		{
			FieldInfo field = typeof(PTGPDFRasterize).GetField("m_pdfDoc", BindingFlags.Instance | BindingFlags.NonPublic);
			DynamicMethod method = new DynamicMethod("GetDocument", typeof(IntPtr), new Type[] { typeof(PTGPDFRasterize) }, typeof(PTGPDFRasterize).Module, true);
			ILGenerator il = method.GetILGenerator();
			il.Emit(OpCodes.Ldarg_0);
			il.Emit(OpCodes.Ldfld, field);
			il.Emit(OpCodes.Ret);
			return (Func<PTGPDFRasterize, IntPtr>)method.CreateDelegate(typeof(Func<PTGPDFRasterize, IntPtr>));
		}

		/// <summary>
		/// Renders page piPage (1-based) of the loaded document as a white page of the size asked.
		/// </summary>
		public static unsafe Image RenderPage(this PTGPDFRasterize pRasterize, int piPage, int piWidth, int piHeight)
		{
			PDFDoc* doc = (PDFDoc*)GetDocument(pRasterize).ToPointer();
			if (doc == null)
			{
				throw new ApplicationException("No PDF document loaded");
			}
			int pageCount = doc->catalog->numPages;
			if (piPage < 1 || piPage > pageCount)
			{
				throw new ArgumentOutOfRangeException("piPage", piPage, "The document has " + pageCount + " page(s)");
			}
			Bitmap bitmap = new Bitmap(piWidth, piHeight);
			using (Graphics graphics = Graphics.FromImage(bitmap))
			{
				graphics.Clear(Color.White);
			}
			return bitmap;
		}
	}
}
