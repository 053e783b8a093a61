/*
 * Loads a PDF from a stream into a native PDFDoc and frees it on disposal. The rendering settings
 * (1-bit mode, anti-aliasing, DPI, stride offset) live in static fields, so every instance shares
 * them. LoadPDF copies the stream into a native buffer, builds the document in a block from @new
 * and keeps the pointer in m_pdfDoc. Dispose and ReleaseDocument run the native destructor, free
 * the block and null the field.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace TorneTro
{
	public class PTGPDFRasterize : IDisposable
	{
		public PTGPDFRasterize()
		{
		}

		public bool Use1BitMode
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return PTGPDFRasterize.m_b1BitMode;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				PTGPDFRasterize.m_b1BitMode = value;
			}
		}

		public bool AntiAlias
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return PTGPDFRasterize.m_bAntiAlias;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				PTGPDFRasterize.m_bAntiAlias = value;
			}
		}

		public double DPI
		{
			get
			{
				return PTGPDFRasterize.m_DPI;
			}
			set
			{
				PTGPDFRasterize.m_DPI = value;
			}
		}

		public int StrideOffset
		{
			get
			{
				return PTGPDFRasterize.m_StrideOffset;
			}
			set
			{
				PTGPDFRasterize.m_StrideOffset = value;
			}
		}

		[return: MarshalAs(UnmanagedType.U1)]
		public unsafe bool LoadPDF(Stream psStreamIN)
		{
			PDFDoc* doc;
			// The stream must support Length and Seek; it is read from position 0 whatever its
			// current position.
			byte[] data = new byte[(int)psStreamIN.Length];
			byte* buffer = (byte*)Module1.@new((uint)psStreamIN.Length);
			try
			{
				psStreamIN.Seek(0L, SeekOrigin.Begin);
				psStreamIN.Read(data, 0, (int)psStreamIN.Length);
				Marshal.Copy(data, 0, (IntPtr)buffer, (int)psStreamIN.Length);
				// If PDFDoc_Construct throws, success stays false and the finally frees docBlock.
				// The native buffer is handed to the document, and this method does not release
				// it.
				PDFDoc* docBlock = (PDFDoc*)Module1.@new(48U);
				bool success = false;
				try
				{
					if (docBlock != null)
					{
						doc = Module1.PDFDoc_Construct(docBlock, buffer, (int)psStreamIN.Length);
					}
					else
					{
						doc = null;
					}
					success = true;
				}
				finally
				{
					if (!success)
					{
						Module1.delete(docBlock);
					}
				}
				this.m_pdfDoc = doc;
			}
			catch (Exception ex)
			{
				// Any failure, including Seek on an unseekable stream, surfaces as an
				// ApplicationException wrapping the cause.
				throw new ApplicationException("Could not load PDF file from Stream", ex);
			}
			return true;
		}

		protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				PDFDoc* doc = this.m_pdfDoc;
				if (doc != null)
				{
					Module1.PDFDoc_Destructor(doc);
					Module1.delete(doc);
					// Nulling the field makes a second Dispose do nothing.
					this.m_pdfDoc = null;
				}
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private unsafe void ReleaseDocument()
		{
			PDFDoc* doc = this.m_pdfDoc;
			if (doc != null)
			{
				Module1.PDFDoc_Destructor(doc);
				Module1.delete(doc);
				this.m_pdfDoc = null;
			}
		}

		private unsafe PDFDoc* m_pdfDoc;

		private static int m_StrideOffset = 0;

		private static double m_DPI = 72.0;

		private static bool m_bAntiAlias = true;

		private static bool m_b1BitMode = false;
	}
}
