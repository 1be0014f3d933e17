/*
 * Wraps a native MrSID image reader. Load opens the file, and PrepareSidObject stacks up to three
 * stages on it: an RGB colour transformer when needed, then a multi-resolution filter and a viewer
 * filter, leaving m_SidFile pointing at the outermost one. Every public read and query goes
 * through that one pointer and returns false, zero or null while it is null, so Load must succeed
 * first. GetScaledBitmap picks a power-of-two read level from the requested sizes. It then either
 * resizes the read bitmap with GDI+ or, for large enlargements, resamples it with a cubic
 * B-spline.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace MapSuiteMrSids
{
	public partial class SidImage : IDisposable {
		/// <summary>
		/// PrepareSidObject adds a colour transformer only when the image's own colour space
		/// differs from this one.
		/// </summary>
		private const LTIColorSpace ViewerColorSpace = LTIColorSpace.RGB;

		/// <summary>
		/// After Load, this holds the outermost stage PrepareSidObject built, not the raw reader.
		/// </summary>
		private unsafe LizardTech.LTIImageStage* m_SidFile;

		public unsafe SidImage() {
			// Null stands for no image loaded; each public method checks it before touching native
			// code.
			m_SidFile = null;
		}

		#region methods

		/// <summary>
		/// Opens the image file; false when it can't be opened.
		/// </summary>
		public unsafe bool Load(string filename) {
			using (MyString name = new MyString(filename)) {
				// The native ANSI copy of the name only has to live for this call, so the using
				// block frees it before PrepareSidObject runs.
				LizardTech.LTIImageStage* reader = NativeSdk.CreateImageReader(name.GetAnsiCharArray());
				if (reader == null) {
					return false;
				}
				m_SidFile = reader;
			}
			PrepareSidObject();
			return true;
		}

		/// <summary>
		/// The region of width x height full-resolution pixels centred on (cx, cy), read at
		/// magnification GetScale(level); null when no image is loaded or the region does not lie
		/// within the image.
		/// </summary>
		public unsafe Bitmap GetBitmap(int cx, int cy, int width, int height, int level) {
			if (m_SidFile == null) {
				return null;
			}
			double scale = GetScale(level);
			// Truncates toward zero: width 501 at level -1 (scale 0.5) gives 250 pixels.
			int destWidth = (int)(width * scale);
			int destHeight = (int)(height * scale);
			// The SDK fills a tightly packed RGB buffer with no row padding, unlike the bitmap
			// rows below.
			byte[] pixels = new byte[destWidth * destHeight * 3];
			fixed (byte* read = pixels) {
				// Integer halving sets the top-left corner: cx 1000 with width 501 starts the read
				// at x 750.
				if (!NativeSdk.ReadRegion(m_SidFile, cx - width / 2, cy - height / 2, width, height, scale, read)) {
					return null;
				}
			}
			Bitmap value = new Bitmap(destWidth, destHeight, PixelFormat.Format24bppRgb);
			BitmapData data = value.LockBits(new Rectangle(0, 0, destWidth, destHeight), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
			byte* row = (byte*)data.Scan0;
			// Bitmap rows may be padded, so the row pointer moves by Stride while the source index
			// uses destWidth * 3.
			for (int y = 0; y < destHeight; y++, row += data.Stride) {
				for (int x = 0; x < destWidth; x++) {
					// The bitmap holds blue, green, red; the SDK reads red, green, blue.
					int i = (y * destWidth + x) * 3;
					row[x * 3] = pixels[i + 2];
					row[x * 3 + 1] = pixels[i + 1];
					row[x * 3 + 2] = pixels[i];
				}
			}
			value.UnlockBits(data);
			return value;
		}

		/// <summary>
		/// Reads the region at level and resamples it to destWidth x destHeight, each pixel the
		/// cubic B-spline weighted mean of the read pixels around it.
		/// </summary>
		private unsafe Bitmap GetScaledUpBitmap(int cx, int cy, int width, int height, int destWidth, int destHeight, int level) {
			Bitmap source = GetBitmap(cx, cy, width, height, level);
			if (source == null) {
				return null;
			}
			Bitmap value = new Bitmap(destWidth, destHeight, PixelFormat.Format24bppRgb);
			BitmapData read = source.LockBits(new Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
			BitmapData data = value.LockBits(new Rectangle(0, 0, destWidth, destHeight), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
			for (int y = 0; y < destHeight; y++) {
				// Maps destination pixel centres onto source centres: source height 400 and
				// destination 300 give row 0 at sy = 0.5 * 400 / 300 - 0.5 ≈ 0.167.
				float sy = (y + 0.5f) * source.Height / destHeight - 0.5f;
				for (int x = 0; x < destWidth; x++) {
					float sx = (x + 0.5f) * source.Width / destWidth - 0.5f;
					float blue = 0f, green = 0f, red = 0f, total = 0f;
					// Takes a 4 x 4 neighbourhood from floor - 1 to floor + 2, the full support of
					// the B-spline weight.
					for (int j = (int)Math.Floor(sy) - 1; j <= (int)Math.Floor(sy) + 2; j++) {
						for (int i = (int)Math.Floor(sx) - 1; i <= (int)Math.Floor(sx) + 2; i++) {
							float weight = GetWeight(sx - i, 2) * GetWeight(sy - j, 2);
							// Clamps row and column so taps beyond the edges repeat the border
							// pixels.
							byte* pixel = (byte*)read.Scan0 + Math.Min(Math.Max(j, 0), source.Height - 1) * read.Stride + Math.Min(Math.Max(i, 0), source.Width - 1) * 3;
							blue += weight * pixel[0];
							green += weight * pixel[1];
							red += weight * pixel[2];
							total += weight;
						}
					}
					byte* target = (byte*)data.Scan0 + y * data.Stride + x * 3;
					// Dividing by the summed weights keeps colours in range even where the weights
					// do not add up to exactly 1.
					target[0] = (byte)Math.Round(blue / total);
					target[1] = (byte)Math.Round(green / total);
					target[2] = (byte)Math.Round(red / total);
				}
			}
			source.UnlockBits(read);
			value.UnlockBits(data);
			source.Dispose();
			return value;
		}

		public Bitmap GetBitmap(int cx, int cy, int width, int height) {
			return GetBitmap(cx, cy, width, height, 0);
		}

		public Bitmap SaveBitmap(string filename, int cx, int cy, int width, int height) {
			Bitmap value = GetBitmap(cx, cy, width, height, 0);
			if (value != null) {
				value.Save(filename, ImageFormat.Bmp);
			}

			return value;
		}

		public Bitmap GetScaledBitmap(int cx, int cy, int width, int height, int destWidth, int destHeight) {
			int largerWidth;
			int largerHeight;
			Bitmap value;

			// Any zero size returns null, which also keeps the scale divisions below from dividing
			// by zero.
			if (width != 0 && height != 0 && destWidth != 0 && destHeight != 0) {
				if (width >= destWidth) {
					largerWidth = width;
				} else {
					largerWidth = destWidth;
				}

				if (height >= destHeight) {
					largerHeight = height;
				} else {
					largerHeight = destHeight;
				}

				int referenceWidth;
				int referenceHeight;
				// The read target is capped at 500 pixels per side, so large requests are read at
				// a reduced level.
				if (largerWidth >= 500) {
					referenceWidth = 500;
				} else {
					referenceWidth = largerWidth;
				}
				int level;
				if (largerHeight >= 500) {
					referenceHeight = 500;
				} else {
					referenceHeight = largerHeight;
				}

				double xScale = (double)referenceWidth / width;
				double yScale = (double)referenceHeight / height;
				double scale;
				// The larger of the two ratios sets the level, so neither axis is read coarser
				// than its reference.
				if (xScale > yScale) {
					scale = xScale;
				} else {
					scale = yScale;
				}
				// Example: 2000 x 1000 shown at 400 x 200 gives references 500 x 500, scale 0.5
				// and level -1. That yields a 1000 x 500 read, which GDI+ then shrinks.
				level = GetLevel(scale);
				// Only enlargements of more than 2x on both axes use the B-spline path. For 100 x
				// 100 to 300 x 300, the scale is 3, so the level is 2 and a 400 x 400 read is
				// resampled.
				if (destWidth * 0.5 > width && destHeight * 0.5 > height) {
					value = GetScaledUpBitmap(cx, cy, width, height, destWidth, destHeight, level);
				} else {
					value = GetBitmap(cx, cy, width, height, level);
					if (value != null) {
						// The intermediate read is disposed once copied; the caller owns the
						// returned bitmap.
						Bitmap scaled = new Bitmap(value, new Size(destWidth, destHeight));
						value.Dispose();
						return scaled;
					}
				}
				return value;
			}

			return null;
		}

		public Bitmap SaveScaledBitmap(string filename, int cx, int cy, int width, int height, int destWidth, int destHeight) {
			Bitmap value = GetScaledBitmap(cx, cy, width, height, destWidth, destHeight);
			if (value != null) {
				value.Save(filename, ImageFormat.Bmp);
			}
			return value;
		}

		/// <summary>
		/// Unlocks the image; returns whether it is unlocked.
		/// </summary>
		public unsafe bool SetPassword(string pwd) {
			if (m_SidFile == null) {
				return false;
			}
			using (MyString password = new MyString(pwd)) {
				// Returning inside the using block still frees the native password copy.
				return NativeSdk.SetPassword((LizardTech.LTIImage*)m_SidFile, password.GetAnsiCharArray());
			}
		}
		public unsafe int GetMaxLevel() {
			if (m_SidFile == null) {
				return 0;
			}
			return NativeSdk.GetNumLevels((LizardTech.LTIImage*)m_SidFile);
		}
		/// <summary>
		/// Each getter passes its slot in the georeference order to GetGeoCoord; on false, the ref
		/// argument keeps its previous value.
		/// </summary>
		public bool GetXResolution(ref double XResolution) {
			return GetGeoCoord(0, ref XResolution);
		}
		public bool GetYResolution(ref double YResolution) {
			return GetGeoCoord(3, ref YResolution);
		}
		public bool GetXU(ref double XU) {
			return GetGeoCoord(4, ref XU);
		}
		public bool GetYU(ref double YU) {
			return GetGeoCoord(5, ref YU);
		}
		public bool GetXRotate(ref double xRotation) {
			return GetGeoCoord(2, ref xRotation);
		}
		public bool GetYRotate(ref double yRotation) {
			return GetGeoCoord(1, ref yRotation);
		}

		public unsafe bool IsLocked() {
			// Short-circuits so the native lock query never runs without a loaded image.
			return m_SidFile != null && NativeSdk.IsLocked((LizardTech.LTIImage*)m_SidFile);
		}

		/// <summary>
		/// Sets value to one of the georeference's six values, in world file order: x resolution,
		/// y rotation, x rotation, y resolution, upper-left x and y; false when the image has none.
		/// </summary>
		private unsafe bool GetGeoCoord(int index, ref double value) {
			double* coord = stackalloc double[6];
			// The six-slot stack buffer must exist before the SDK writes into it.
			if (m_SidFile == null || !NativeSdk.GetGeoCoord((LizardTech.LTIImage*)m_SidFile, coord)) {
				return false;
			}
			value = coord[index];
			return true;
		}

		private unsafe void PrepareSidObject() {
			LizardTech.LTIViewerImageFilter* viewerFilter;
			LizardTech.LTIMultiResFilter* multiResFilter;

			// Each new stage takes the current top as its input and then becomes the new top, so
			// the order of these assignments sets the order of the chain.
			if (NativeSdk.GetColorSpace((LizardTech.LTIImage*)this.m_SidFile) != ViewerColorSpace) {
				LizardTech.LTIColorTransformer* colorTransformer = NativeSdk.CreateColorTransformer();
				NativeSdk.SetColorTransformerInput(colorTransformer, this.m_SidFile, ViewerColorSpace, 3);
				this.m_SidFile = (LizardTech.LTIImageStage*)colorTransformer;
			}
			multiResFilter = NativeSdk.CreateMultiResFilter();
			NativeSdk.SetMultiResFilterInput(multiResFilter, this.m_SidFile);
			this.m_SidFile = (LizardTech.LTIImageStage*)multiResFilter;
			viewerFilter = NativeSdk.CreateViewerImageFilter();
			NativeSdk.SetViewerImageFilterInput(viewerFilter, this.m_SidFile, true, true);
			this.m_SidFile = (LizardTech.LTIImageStage*)viewerFilter;
		}

		private double GetScale(int level) {
			return Math.Pow(2.0, level);
		}

		private int GetLevel(double scale) {
			// log10(scale) / log10(2) is log2(scale), rounded to the nearest level: a scale of 0.3
			// gives -1.74, so level -2.
			return (int)Math.Round(Math.Log10(scale) / Math.Log10(2.0));
		}

		/// <summary>
		/// Quality 1 is a box filter and quality 2 a cubic B-spline; any other value gives zero
		/// weight.
		/// </summary>
		private float GetWeight(float value, int drawingQuality) {
			if (drawingQuality == 1) {
				if (Math.Abs(value) <= 0.5) {
					return 1f;
				} else {
					return 0f;
				}
			} else if (drawingQuality == 2) {
				double distance = Math.Abs(value);
				if (distance < 1.0) {
					// Example B-spline weights: 4/6 at distance 0, and 1/6 at distance 1 from
					// either branch, so the two pieces join.
					return (float)(((distance * 3.0 - 6.0) * (distance * distance) + 4.0) / 6.0);
				} else if (distance < 2.0) {
					double distanceToTwo = 2.0 - distance;
					return (float)(distanceToTwo * distanceToTwo * distanceToTwo / 6.0);
				} else return 0f;
			}

			return 0f;
		}

		private bool TestLoad() {
			return true;
		}
		#endregion

		#region IDisposable members
		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Deletes the chain of stages, once.
		/// </summary>
		protected virtual unsafe void Dispose(bool disposing) {
			// Resetting to null makes a second Dispose call do nothing.
			if (m_SidFile != null) {
				NativeSdk.Delete(m_SidFile);
				m_SidFile = null;
			}
		}
		#endregion

	}

}
