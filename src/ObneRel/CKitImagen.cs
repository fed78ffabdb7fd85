/*
 * Wraps FreeImage calls that inspect and rewrite image files, mostly multi-page TIFFs, plus one
 * extractor built on WPF decoding. Each operation picks the image format from the file name. The
 * resolution, bit-depth and black-and-white methods then take a multi-page path for TIFF and a
 * single-bitmap path for other formats, while the page-editing methods accept only TIFF. Methods
 * report success as a bool and, on most failure paths, leave a message in the shared Error field.
 * Page-editing methods build a temporary TIFF beside the original, close both files, then delete
 * the original and rename the copy into its place. GetBitmap serves ExtraerNumeroPagina2 by
 * turning a decoded WPF frame into a GDI+ bitmap it can save.
 */
using System;
using FreeImageAPI;
using System.IO;
using System.Drawing;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using System.Windows.Interop;
using System.Windows;

namespace ObneRel
{
	public class CKitImagen
	{
		/// <summary>
		/// Holds the message from the latest failure. Success paths never reset it, so it is
		/// meaningful only right after a call has returned false.
		/// </summary>
		public string Error;

		public CKitImagen()
		{
		}

		public string GetCopyrightMessage()
		{
			Microsoft.VisualBasic.ApplicationServices.AssemblyInfo Info = My.MyProject.Application.Info;
			return Info.ProductName + " " + My.MyProject.Application.Info.Version.ToString() + "\r\nCopiRight Lorvivex S.L.\r\n\r\n" + FreeImage.GetCopyrightMessage();
		}

		/// <summary>
		/// Returns the bit depth through iBPP, so a 1-bit black-and-white page gives 1. For a TIFF
		/// only page 0 is read. Other formats are fully loaded and then freed. If a TIFF has zero
		/// pages, iBPP is left untouched and true is still returned.
		/// </summary>
		public bool BitsPorPixel(string strRutaImagen, ref int iBPP)
		{
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(strRutaImagen);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else
				{
					if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
					{
						FIMULTIBITMAP multiImagen = FreeImage.OpenMultiBitmapEx(strRutaImagen);
						if (FreeImage.GetPageCount(multiImagen) > 0)
						{
							FIBITMAP pagina = FreeImage.LockPage(multiImagen, 0);
							iBPP = checked((int)FreeImage.GetBPP(pagina));
							// Passing false unlocks the page without writing it back, since it was
							// only read.
							FreeImage.UnlockPage(multiImagen, pagina, false);
						}
						FreeImage.CloseMultiBitmapEx(ref multiImagen);
					}
					else
					{
						FIBITMAP imagen = FreeImage.LoadEx(strRutaImagen);
						if (imagen.IsNull)
						{
							Error = "No se puede cargar la ruta seleccionada";
							return false;
						}
						iBPP = checked((int)FreeImage.GetBPP(imagen));
						FreeImage.UnloadEx(ref imagen);
					}
					resultado = true;
				}
			}
			catch (Exception ex)
			{
				// The ProjectData calls keep the Visual Basic Err object in step with the caught
				// exception. The text the caller sees goes into Error.
				ProjectData.SetProjectError(ex);
				Error = ex.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			return resultado;
		}

		/// <summary>
		/// Rewrites the stored resolution in place. The horizontal dots-per-meter value is read,
		/// multiplied by 100 and written to both axes, so a page at 3780 (about 96 dpi) becomes
		/// 378000 in X and Y. The vertical value is never read. TIFF pages are written back through
		/// lock and unlock, while other formats are saved over the original path.
		/// </summary>
		public bool PonerloAResolucion(string archivoOriginal)
		{
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(archivoOriginal);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else
				{
					if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
					{
						// Opened with create_new false and read_only false, so changed pages can
						// be written back into this same file.
						FIMULTIBITMAP multiImagen = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, archivoOriginal, false, false, true, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
						if (multiImagen.IsNull)
						{
							Error = "No se puede cargar la ruta seleccionada";
							return false;
						}
						int numPaginas = FreeImage.GetPageCount(multiImagen);
						for (int i = 0; i <= numPaginas; i = checked(i + 1))
						{
							FIBITMAP pagina = FreeImage.LockPage(multiImagen, i);
							// A page that fails to lock comes back null and is skipped rather than
							// treated as an error.
							if (!pagina.IsNull)
							{
								int resolucion = checked((int)FreeImage.GetDotsPerMeterX(pagina));
								// The product is computed as an int inside checked. A value above
								// int.MaxValue / 100 throws OverflowException, and the outer catch
								// turns that into false with its message.
								FreeImage.SetDotsPerMeterX(pagina, checked((uint)(resolucion * 100)));
								FreeImage.SetDotsPerMeterY(pagina, checked((uint)(resolucion * 100)));
								// Passing true writes the modified page back into the multibitmap.
								// The file on disk is updated when it is closed.
								FreeImage.UnlockPage(multiImagen, pagina, true);
							}
						}
						FreeImage.CloseMultiBitmapEx(ref multiImagen);
					}
					else
					{
						FIBITMAP imagen = FreeImage.LoadEx(archivoOriginal);
						if (imagen.IsNull)
						{
							Error = "No se puede cargar la ruta seleccionada";
							return false;
						}
						int resolucion = checked((int)FreeImage.GetDotsPerMeterX(imagen));
						FreeImage.SetDotsPerMeterX(imagen, checked((uint)(resolucion * 100)));
						FreeImage.SetDotsPerMeterY(imagen, checked((uint)(resolucion * 100)));
						FreeImage.SaveEx(imagen, archivoOriginal);
						FreeImage.UnloadEx(ref imagen);
					}
					resultado = true;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Error = ex.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			return resultado;
		}

		/// <summary>
		/// Thresholds the image at level 128 into a 1-bit bitmap and writes it to strRutaAGuardar,
		/// copying the source's X resolution onto both axes of the result. For a TIFF each page
		/// that locks is converted and appended to a new multi-page file. Other formats produce one
		/// saved image. strRutaAGuardar is passed by ref but is not reassigned.
		/// </summary>
		public bool ConvertirABlancoNegro(string strRutaImagen, ref string strRutaAGuardar)
		{
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(strRutaImagen);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else
				{
					if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
					{
						FIMULTIBITMAP origen = FreeImage.OpenMultiBitmapEx(strRutaImagen);
						// Opening with create_new true starts an empty TIFF at the output path,
						// and the converted pages are appended to it.
						FIMULTIBITMAP destino = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, strRutaAGuardar, true, false, true, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
						if (origen.IsNull)
						{
							Error = "No se puede cargar la ruta seleccionada";
							return false;
						}
						int numPaginas = FreeImage.GetPageCount(origen);
						for (int i = 0; i <= numPaginas; i = checked(i + 1))
						{
							FIBITMAP pagina = FreeImage.LockPage(origen, i);
							if (!pagina.IsNull)
							{
								int resolucion = checked((int)FreeImage.GetDotsPerMeterX(pagina));
								// Threshold returns a separate bitmap, so the source page is
								// unlocked unchanged and the copy is released after it has been
								// appended.
								FIBITMAP paginaBN = FreeImage.Threshold(pagina, 128);
								FreeImage.SetDotsPerMeterX(paginaBN, checked((uint)resolucion));
								FreeImage.SetDotsPerMeterY(paginaBN, checked((uint)resolucion));
								FreeImage.AppendPage(destino, paginaBN);
								FreeImage.UnlockPage(origen, pagina, false);
								FreeImage.UnloadEx(ref paginaBN);
							}
						}
						FreeImage.CloseMultiBitmapEx(ref origen);
						FreeImage.CloseMultiBitmapEx(ref destino);
					}
					else
					{
						FIBITMAP imagen = FreeImage.LoadEx(strRutaImagen);
						if (imagen.IsNull)
						{
							Error = "No se puede cargar la ruta seleccionada";
							return false;
						}
						int resolucion = checked((int)FreeImage.GetDotsPerMeterX(imagen));
						FIBITMAP imagenBN = FreeImage.Threshold(imagen, 128);
						FreeImage.SetDotsPerMeterX(imagenBN, checked((uint)resolucion));
						FreeImage.SetDotsPerMeterY(imagenBN, checked((uint)resolucion));
						// The source is freed before saving, because only the thresholded copy is
						// written.
						FreeImage.UnloadEx(ref imagen);
						FreeImage.SaveEx(imagenBN, strRutaAGuardar);
						FreeImage.UnloadEx(ref imagenBN);
					}
					resultado = true;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Error = ex.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			return resultado;
		}

		/// <summary>
		/// Drops page 0 of a TIFF by copying the remaining pages into a temporary file and then
		/// swapping it in. Both multibitmaps are closed first: closing writes the copy out and
		/// releases the source file so it can be deleted. If the delete or rename fails, false is
		/// returned and Error keeps its earlier value.
		/// </summary>
		public bool QuitarPrimeraPagina(string strRutaImagen)
		{
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(strRutaImagen);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
				{
					// The temporary name is the full original name plus a suffix, so scan.tif
					// gives scan.tif0.tif.
					string rutaTemporal = strRutaImagen + "0.tif";
					FIMULTIBITMAP origen = FreeImage.OpenMultiBitmapEx(strRutaImagen);
					FIMULTIBITMAP destino = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, rutaTemporal, true, false, true, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
					if (origen.IsNull)
					{
						Error = "No se puede cargar la ruta seleccionada";
						resultado = false;
					}
					else
					{
						int numPaginas = FreeImage.GetPageCount(origen);
						// Starting at index 1 skips the first page. Pages that lock as null are
						// not copied.
						for (int i = 1; i <= numPaginas; i = checked(i + 1))
						{
							FIBITMAP pagina = FreeImage.LockPage(origen, i);
							if (!pagina.IsNull)
							{
								FreeImage.AppendPage(destino, pagina);
								FreeImage.UnlockPage(origen, pagina, false);
							}
						}
						FreeImage.CloseMultiBitmapEx(ref origen);
						FreeImage.CloseMultiBitmapEx(ref destino);
						try
						{
							// The original is deleted first, because File.Move throws when its
							// target already exists.
							FileSystem.Kill(strRutaImagen);
							File.Move(rutaTemporal, strRutaImagen);
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							ProjectData.ClearProjectError();
							return false;
						}
						resultado = true;
					}
				}
				else
				{
					Error = "Tipo de archivo no válido para esta operación";
					resultado = false;
				}
			}
			catch (Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Error = ex2.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			return resultado;
		}

		/// <summary>
		/// Keeps only the first and last pages of a TIFF, using the same temporary-file swap as
		/// QuitarPrimeraPagina. A three-page file keeps indexes 0 and 2, and a one-page file keeps
		/// its single page once.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoOptimization | MethodImplOptions.NoInlining)]
		public bool QuedarsePrimeraUltimaPagina(string strRutaImagen)
		{
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(strRutaImagen);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
				{
					string rutaTemporal = strRutaImagen + "0.tif";
					FIMULTIBITMAP origen = FreeImage.OpenMultiBitmapEx(strRutaImagen);
					FIMULTIBITMAP destino = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, rutaTemporal, true, false, true, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
					if (origen.IsNull)
					{
						Error = "No se puede cargar la ruta seleccionada";
						resultado = false;
					}
					else
					{
						int numPaginas = FreeImage.GetPageCount(origen);
						// If page 0 fails to lock, nothing is appended for it and the last page is
						// still handled.
						FIBITMAP pagina = FreeImage.LockPage(origen, 0);
						if (!pagina.IsNull)
						{
							FreeImage.AppendPage(destino, pagina);
							FreeImage.UnlockPage(origen, pagina, false);
						}
						// The last page is at numPaginas - 1. With a one-page file that page is
						// already copied, so the last page is only taken when there are more.
						pagina = numPaginas > 1 ? FreeImage.LockPage(origen, checked(numPaginas - 1)) : default(FIBITMAP);
						if (!pagina.IsNull)
						{
							FreeImage.AppendPage(destino, pagina);
							FreeImage.UnlockPage(origen, pagina, false);
						}
						FreeImage.CloseMultiBitmapEx(ref origen);
						FreeImage.CloseMultiBitmapEx(ref destino);
						try
						{
							FileSystem.Kill(strRutaImagen);
							File.Move(rutaTemporal, strRutaImagen);
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							ProjectData.ClearProjectError();
							return false;
						}
						resultado = true;
					}
				}
				else
				{
					Error = "Tipo de archivo no válido para esta operación";
					resultado = false;
				}
			}
			catch (Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Error = ex2.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			return resultado;
		}

		/// <summary>
		/// Copies page NumPag, counted from 1, of a TIFF into a new file at strRutaAGuardar and
		/// reports the page count through TotalImgs. For example, NumPag 3 locks index 2. If that
		/// page does not lock, the method returns false without setting Error. The finally block
		/// closes both multibitmaps on every outcome and then forces a garbage collection.
		/// </summary>
		public bool ExtraerNumeroPagina(string strRutaImagen, int NumPag, string strRutaAGuardar, ref int TotalImgs)
		{
			FIMULTIBITMAP origen = default(FIMULTIBITMAP);
			FIMULTIBITMAP destino = default(FIMULTIBITMAP);
			FIBITMAP pagina = default(FIBITMAP);
			bool resultado;
			try
			{
				FREE_IMAGE_FORMAT formato = FreeImage.GetFIFFromFilename(strRutaImagen);
				if (formato == FREE_IMAGE_FORMAT.FIF_UNKNOWN)
				{
					Error = "Tipo de archivo desconocido";
					resultado = false;
				}
				else if (formato == FREE_IMAGE_FORMAT.FIF_TIFF)
				{
					origen = FreeImage.OpenMultiBitmapEx(strRutaImagen, true, false);
					destino = FreeImage.OpenMultiBitmap(FREE_IMAGE_FORMAT.FIF_TIFF, strRutaAGuardar, true, true, false, FREE_IMAGE_LOAD_FLAGS.DEFAULT);
					if (origen.IsNull)
					{
						Error = "No se puede cargar la ruta seleccionada";
						resultado = false;
					}
					else
					{
						if (!Information.IsNothing(TotalImgs))
						{
							TotalImgs = FreeImage.GetPageCount(origen);
						}
						pagina = FreeImage.LockPage(origen, checked(NumPag - 1));
						if (!pagina.IsNull)
						{
							FreeImage.AppendPage(destino, pagina);
							FreeImage.UnlockPage(origen, pagina, false);
							resultado = true;
						}
						else
						{
							resultado = false;
						}
					}
				}
				else
				{
					Error = "Tipo de archivo no válido para esta operación";
					resultado = false;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Error = ex.Message;
				resultado = false;
				ProjectData.ClearProjectError();
			}
			finally
			{
				FreeImage.CloseMultiBitmapEx(ref destino);
				FreeImage.CloseMultiBitmapEx(ref origen);
				destino = default(FIMULTIBITMAP);
				origen = default(FIMULTIBITMAP);
				pagina = default(FIBITMAP);
				GC.Collect();
			}
			return resultado;
		}

		/// <summary>
		/// Performs the same extraction with WPF's TiffBitmapDecoder instead of FreeImage. Frame
		/// NumPag - 1 is decoded, converted by GetBitmap and saved as TIFF through GDI+. An
		/// out-of-range NumPag throws before TotalImgs is set. Any exception returns false and puts
		/// the prefixed message in Error. The stream is disposed in finally on both success and
		/// failure.
		/// </summary>
		public bool ExtraerNumeroPagina2(string strRutaImagen, int NumPag, string strRutaAGuardar, ref int TotalImgs)
		{
			Stream fileStream = null;
			try
			{
				fileStream = new FileStream(strRutaImagen, FileMode.Open, FileAccess.Read);
				TiffBitmapDecoder tiffBitmapDecoder = new TiffBitmapDecoder(fileStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default);
				BitmapSource bitmapSource = tiffBitmapDecoder.Frames[checked(NumPag - 1)];
				TotalImgs = tiffBitmapDecoder.Frames.Count;
				Bitmap bitmap = GetBitmap(bitmapSource);
				bitmap.Save(strRutaAGuardar, System.Drawing.Imaging.ImageFormat.Tiff);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Error = "Tipo de archivo no válido para esta operación. " + ex.Message;
				ProjectData.ClearProjectError();
				return false;
			}
			finally
			{
				if (fileStream != null)
				{
					fileStream.Dispose();
				}
			}
			return true;
		}

		/// <summary>
		/// Converts a WPF BitmapSource into a new 24-bit GDI+ Bitmap by locking its pixel buffer
		/// write-only and letting CopyPixels fill it directly. Because the source is first
		/// converted to Bgr24, alpha and palette data are flattened to plain BGR. The caller owns
		/// the returned Bitmap.
		/// </summary>
		public Bitmap GetBitmap(BitmapSource source)
		{
			source = new FormatConvertedBitmap(source, PixelFormats.Bgr24, null, 0);
			Bitmap bitmap = new Bitmap(source.PixelWidth, source.PixelHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
			System.Drawing.Imaging.BitmapData bitmapData = bitmap.LockBits(new Rectangle(System.Drawing.Point.Empty, bitmap.Size), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
			// The source is first converted to Bgr24, so its rows match the 24bpp RGB layout
			// byte for byte. The buffer size is Height * Stride: a 100x50 image has a stride
			// of 300 bytes (100 * 3, already a multiple of 4), giving 15000 bytes.
			source.CopyPixels(System.Windows.Int32Rect.Empty, bitmapData.Scan0, checked(bitmapData.Height * bitmapData.Stride), bitmapData.Stride);
			// Unlocking commits the copied pixels. It must come after CopyPixels and before the
			// bitmap is used or saved.
			bitmap.UnlockBits(bitmapData);
			return bitmap;
		}
	}
}
