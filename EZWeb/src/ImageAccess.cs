/*
 * Loads ordinary image files and PCX files into 24-bit RGB bitmaps and can reduce them to black
 * and white. OpenImageFile and OpenPCXFileToBitmap both end by drawing the decoded image onto a
 * 24-bit canvas, optionally passing it through DitherImage, and returning a RotatableCopy so
 * callers can rotate the result. DitherImage overwrites a 24-bit bitmap in place with black or
 * white pixels, which AnyBitmapTo1Bits can then pack into a 1-bit image by thresholding.
 * GraphicsRotation prepares a Graphics for drawing an image turned by a right angle, and
 * PCXFileIsMonochrome reads only the PCX header to report a depth of 1.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using System.IO;

namespace EZWeb
{
    class ImageAccess
    {
        /// <summary>
        /// Returns null when the file does not exist. Otherwise the loaded image is redrawn as
        /// 24-bit and dithered when the chosen type is nonzero, and the loaded bitmap is disposed.
        /// Dither_Type uses DitherImage's codes: 0 keeps the colours, 1 and 2 use an ordered
        /// matrix, and 3 uses error diffusion.
        /// </summary>
        public static Bitmap OpenImageFile(string FileName, int Dither_Type, bool AutoDither)
        {
            Bitmap bmp;
            Bitmap bmpSource;
            int dither_type = Dither_Type;

            // Dither_Type is ignored when AutoDither is set.
            if (AutoDither) dither_type = 3;  // dither automatically using Floyd-Steinberg

            FileInfo P_file_info = new FileInfo(FileName);
            if (P_file_info.Exists == false)
            {
                return null;
            }

            // A Bitmap built from a file keeps that file open until the bitmap is disposed, so bmp
            // is released once the 24-bit copy exists.
            bmp = new Bitmap(FileName);

            bmpSource = AnyBitmapTo24Bits(bmp);
            if (dither_type != 0) ImageAccess.DitherImage(bmpSource,dither_type);


            bmp.Dispose();
            return bmpSource;
        }
        /// <summary>
        /// Redraws any pixel format, including indexed ones that cannot host a Graphics, onto a new
        /// 24-bit canvas of the same size. Clearing to white first means transparent or
        /// semi-transparent source pixels end up blended onto white. The source bitmap stays with
        /// the caller.
        /// </summary>
        public static Bitmap AnyBitmapTo24Bits(Bitmap bmpSource)
        {
            int imageWidth = bmpSource.Width;
            int imageHeight = bmpSource.Height;
            Bitmap bmpResult = new Bitmap(imageWidth, imageHeight, PixelFormat.Format24bppRgb);
            Graphics GP = Graphics.FromImage(bmpResult);
            GP.Clear(Color.White);
            GP.DrawImage(bmpSource, 0, 0, imageWidth, imageHeight);
            GP.Dispose();
            // The drawn canvas is swapped for a clone before it is returned, for the reason given
            // on RotatableCopy.
            return RotatableCopy(bmpResult);
        }
        /// <summary>
        /// A copy of a bitmap that a Graphics was opened on, disposing the drawn one. Callers
        /// rotate the result, and libgdiplus 6.1 aborts the process (double free) in RotateFlip
        /// on the drawn bitmap itself, even after its Graphics is disposed.
        /// </summary>
        private static Bitmap RotatableCopy(Bitmap drawn)
        {
            Bitmap copy = (Bitmap)drawn.Clone();
            drawn.Dispose();
            return copy;
        }
        /// <summary>
        /// Packs an image into a 1-bit bitmap by thresholding, normally after DitherImage has made
        /// every pixel black or white. The width is rounded up to a multiple of 8 (for example, 13
        /// pixels become 16), and the source is stretched to fill it. That gives each output byte
        /// exactly 8 pixels. It also makes the 24-bit row length, width times 3, a multiple of 4,
        /// so the 24-bit buffer has no row padding and can be walked with one running index.
        /// </summary>
        public static Bitmap AnyBitmapTo1Bits(Bitmap bmpSource)
        {

            int imageWidth = (bmpSource.Width + 7) / 8 * 8;
            int imageHeight = bmpSource.Height;
            Bitmap bmpResult;
            Bitmap bmp24Bit = new Bitmap(imageWidth, imageHeight, PixelFormat.Format24bppRgb);

            Graphics GP = Graphics.FromImage(bmp24Bit);
            GP.DrawImage(bmpSource, 0, 0, imageWidth, imageHeight);
            GP.Dispose();

            bmpResult = new Bitmap(imageWidth, imageHeight, PixelFormat.Format1bppIndexed);
            Rectangle bounds = new Rectangle(0, 0, bmp24Bit.Width, bmp24Bit.Height);
            BitmapData bmpData = bmp24Bit.LockBits(bounds, ImageLockMode.ReadOnly, bmp24Bit.PixelFormat);
            BitmapData resultData = bmpResult.LockBits(bounds, ImageLockMode.ReadWrite, bmpResult.PixelFormat);
            IntPtr p = bmpData.Scan0;
            IntPtr pr = resultData.Scan0;
            // Holds only because the rounded width leaves the 24-bit stride equal to Width * 3.
            int numBytes = bmp24Bit.Width * bmp24Bit.Height * 3;
            int numBytesResult = resultData.Stride;
            int arrayBytesResult = numBytesResult * bmp24Bit.Height;
            byte[] valuesOriginal = new byte[numBytes];        // 24 bit values
            byte[] valuesResult = new byte[arrayBytesResult];  // 1 bit values
            // powers holds the mask for each bit position, most significant first, so pixel x
            // lands in bit 7 - x % 8. inverted holds the complement of each mask, used to clear
            // that bit.
            byte[] powers = { 128, 64, 32, 16, 8, 4, 2, 1 };
            byte[] inverted = { 127, 191, 223, 239, 247, 251, 253, 254 };

            // Copy the RGB values into the array.
            Marshal.Copy(p, valuesOriginal, 0, numBytes);
            // Reading the result buffer first keeps any bytes between a row's packed pixels and
            // its stride as the bitmap had them, since the loop writes only Width / 8 bytes per
            // row.
            Marshal.Copy(pr, valuesResult, 0, arrayBytesResult);

            int Width = bmp24Bit.Width;
            int Height = bmp24Bit.Height;
            int wkIndex = 0;
            int yIndex = 0;
            for (int y = 0; y < Height; y++)
            {
                // Each row restarts at its stride offset in the packed buffer, while wkIndex keeps
                // running through the unpadded 24-bit buffer.
                yIndex = y * numBytesResult;
                for (int x = 0, bit = 0; x < Width; x++, bit++, wkIndex += 3)
                {
                    // After eight pixels the next output byte begins. Each byte starts as 255,
                    // with all bits set, and pixels below the threshold clear their bit.
                    if (bit == 8)
                    {
                        bit = 0;
                        yIndex++;
                    }
                    if (bit == 0) valuesResult[yIndex] = 255;
                    // Write out the changed value for this pixel.
                    if (valuesOriginal[wkIndex] < 127) // 50%
                    {
                        // Only the first byte of each pixel is tested, which is blue in GDI+'s
                        // 24-bit memory order. Values 0 to 126 clear the bit and 127 to 255 set
                        // it. For dithered input all three channels are equal, so this is the same
                        // as testing the gray level.
                        valuesResult[yIndex] = (byte)(valuesResult[yIndex] & inverted[bit]);
                    }
                    else
                    {
                        valuesResult[yIndex] = (byte)(valuesResult[yIndex] | powers[bit]);
                    }
                }
            }

            // Copy valuesResult to result after manipulation. 
            Marshal.Copy(valuesResult, 0, pr, arrayBytesResult);

            // Both buffers are unlocked before the 24-bit scratch bitmap is disposed. The 1-bit
            // result belongs to the caller.
            bmp24Bit.UnlockBits(bmpData);
            bmpResult.UnlockBits(resultData);
            bmp24Bit.Dispose();
            return bmpResult;
        }
        /// <summary>
        /// Rewrites a 24-bit bitmap in place so every pixel becomes black or white. It copies the
        /// locked bits into a byte array, walks each row from its stride offset three bytes per
        /// pixel, writes the chosen level to all three channels, and copies the array back. Types 1
        /// and 2 compare each pixel with a threshold matrix tiled over the image by y and x modulo
        /// its size. Type 3 spreads each pixel's rounding error onto neighbours not yet visited.
        /// Any other type writes the gray value unchanged, leaving a grayscale image. The bitmap
        /// must be 24bpp, since three bytes per pixel are assumed.
        /// </summary>
        public static void DitherImage(Bitmap bmpSource, int Dither_Type)
        {
            // Dither_Type: 1 = 6x6 random color diffusion, 2 = 4x4 random color diffusion, 3 = Floyd-Steinberg
            float[,] matrix6x6 = {  { 135, 165, 150, 120, 90, 105 },
                                { 180, 255, 240, 75, 0, 15 },
                                { 195, 210, 225, 60, 45, 30 }, 
                                { 120, 90, 105, 135, 165, 150 }, 
                                { 75, 0, 15, 180, 255, 240 }, 
                                { 60, 45, 30, 195, 210, 225 }
                                      };
            float[,] matrix4x4 = { { 17, 255, 34, 187 }, { 153, 85, 170, 102 }, { 51, 221, 0, 238 }, { 187, 119, 136, 68 } };
            float gray;
            IntPtr PTR_SOURCE;
            Rectangle rect = new Rectangle(0, 0, bmpSource.Width, bmpSource.Height);
            BitmapData bmpSourceData = bmpSource.LockBits(rect, ImageLockMode.ReadWrite, bmpSource.PixelFormat);
            PTR_SOURCE = bmpSourceData.Scan0;
            int stride = bmpSourceData.Stride;
            int arrayBytes = stride * bmpSource.Height;
            byte[] sourceByteArray = new byte[arrayBytes];
            Marshal.Copy(PTR_SOURCE, sourceByteArray, 0, arrayBytes);
            int source_Index = 0;
           
            // For type 3, topCError holds the error for the row being processed and bottomCError
            // collects what is pushed down to the next row.
            float[] topCError = new float[bmpSource.Width];
            float[] bottomCError = new float[bmpSource.Width];
            float error;
            int x;
            for (x = 0; x < bmpSource.Width; x++) { topCError[x] = 0; bottomCError[x] = 0; }
            int y;
            source_Index = 0;
            for (y = 0; y < bmpSource.Height; y++)
            {
                source_Index = y * stride;
                // Before each row, what the previous row pushed down becomes the current row's
                // error and the next-row buffer is zeroed. On the first row both buffers are still
                // zero.
                if (Dither_Type == 3)
                {
                    for (x = 0; x < bmpSource.Width; x++)      // shift buffers lines
                    {
                        topCError[x] = bottomCError[x];
                        bottomCError[x] = 0;
                    }
                }
                for (x = 0; x < bmpSource.Width; x++)
                {
                    // Computes luma with the 0.299/0.587/0.114 weights, reading the bytes in blue,
                    // green, red order. The added 0.5 rounds the value when it is later truncated
                    // to a byte. A pure green pixel gives 255 * 0.587 + 0.5 = 150.185.
                    gray = sourceByteArray[source_Index] * 0.114f + sourceByteArray[source_Index + 1] * 0.587f + sourceByteArray[source_Index + 2] * 0.299f + 0.5f;
                    switch (Dither_Type)
                    {
                        case 1:
                            // A pixel turns white when its gray reaches the matrix entry for its
                            // position, so larger entries need brighter pixels. For example, at y
                            // = 1, x = 4 the 6x6 entry is 0, so any pixel there becomes white.
                            if (gray >= matrix6x6[y % 6, x % 6]) gray = 255; else gray = 0;
                            break;
                        case 2:
                            if (gray >= matrix4x4[y % 4, x % 4]) gray = 255; else gray = 0;
                            break;
                        case 3:
                            // The error carried from earlier pixels is added to this pixel's gray,
                            // and the sum decides the level. The difference from the chosen 0 or
                            // 255 then goes 7/16 to the right, 1/16 lower right, 5/16 below and
                            // 3/16 lower left, skipping neighbours outside the image. A sum of
                            // 100, for example, becomes black with error 100, sending 43.75 right,
                            // 6.25 lower right, 31.25 below and 18.75 lower left.
                            topCError[x] += gray;        //get top error
                            if (topCError[x] > 128)      // if >128 pixel will be white, else pixel will be black
                            {
                                gray = 255;
                                error = topCError[x] - 255;   // calculate error
                            }
                            else
                            {
                                gray = 0;
                                error = topCError[x] - 0;   // calculate error
                            }
                            if (x < (bmpSource.Width - 1)) topCError[x + 1] += (float)(0.4375 * error);
                            if (x < (bmpSource.Width - 1) && y < (bmpSource.Height - 1)) bottomCError[x + 1] += (float)(0.0625 * error);
                            if (y < (bmpSource.Height - 1)) bottomCError[x] += (float)(0.3125 * error);
                            if (x > 0 && y < (bmpSource.Height - 1)) bottomCError[x - 1] += (float)(0.1875 * error);
                            break;
                    }
                    // The level is written to all three channels and source_Index moves past the
                    // pixel. Rows stay aligned only because the index is reset to y * stride at
                    // the start of each row.
                    sourceByteArray[source_Index++] = (byte)(gray);
                    sourceByteArray[source_Index++] = (byte)(gray);
                    sourceByteArray[source_Index++] = (byte)(gray);
                }
            }
            // Copy the RGB ValuesS back to the bitmap
            Marshal.Copy(sourceByteArray, 0, PTR_SOURCE, arrayBytes);
            bmpSource.UnlockBits(bmpSourceData);
        }

        /// <summary>
        /// Sets up a Graphics so that drawing an ImageWidth by ImageHeight image at the origin
        /// shows it turned clockwise by 90, 180 or 270 degrees and still lying in the positive
        /// quadrant. Each RotateTransform is prepended, so points are rotated first and then
        /// shifted. For 90 degrees, (x, y) maps to (ImageHeight - y, x), so the target must be
        /// ImageHeight wide. Any other angle leaves the Graphics unchanged.
        /// </summary>
        public static void GraphicsRotation(Graphics GP, int Rotation, int ImageWidth, int ImageHeight)
        {
            switch (Rotation)
            {
                case 90: GP.TranslateTransform(ImageHeight, 0);
                         GP.RotateTransform(90); break;
                case 180:GP.TranslateTransform(ImageWidth, ImageHeight);
                         GP.RotateTransform(180); break;
                case 270:GP.TranslateTransform(0, ImageWidth);
                         GP.RotateTransform(270); break;
                case 0:  break;
            }
        }

        /// --------------------------------------------------------------------------------------------
        /// <summary>
        /// Get bits per pixel of PCX File
        /// </summary>
        /// <param name="FileName">Full path and name of PCX File</param>
        /// <returns>True if PCX File is Monchrome (Bits per pixel = 1)</returns>
        /// <remarks>Structure and Code adapted from http://msdn.microsoft.com/library/en-us/dnarch/html/imagehandling.asp?frame=true#imagehandling_topic3</remarks>
        /// --------------------------------------------------------------------------------------------
        public static bool PCXFileIsMonochrome(string FileName)
        {
            // Returns false for a missing file. It also returns false for a file of 128 bytes or
            // less, because the header is then never read and bitsPerPixel keeps its default of 0.
            if (!File.Exists(FileName)) return false;

            byte[] fileContent = File.ReadAllBytes(FileName);
            PCXHeader pcxHeader = new PCXHeader();
            MemoryStream stream = new MemoryStream(fileContent);

            int fileLength = (int)stream.Length;
            BinaryReader Input = new BinaryReader(stream);

            if (fileLength > 128) // File is longer than necessary for a header.
            {
                // Header is the first 128 bytes.
                stream.Seek(0, SeekOrigin.Begin);
                // Fields are read in file order, with multi-byte values little-endian as
                // BinaryReader reads them. The 4 single bytes, 6 shorts, 48-byte palette, 2 bytes,
                // 4 shorts and 54-byte filler add up to exactly 128 bytes.
                pcxHeader.manufacturer = Input.ReadByte();
                pcxHeader.version = Input.ReadByte();
                pcxHeader.encoding = Input.ReadByte();
                pcxHeader.bitsPerPixel = Input.ReadByte();
                pcxHeader.xMin = Input.ReadInt16();
                pcxHeader.yMin = Input.ReadInt16();
                pcxHeader.xMax = Input.ReadInt16();
                pcxHeader.yMax = Input.ReadInt16();
                pcxHeader.hResolution = Input.ReadInt16();
                pcxHeader.vResolution = Input.ReadInt16();

                // Each byte is widened to the char with the same code, so the string holds the raw
                // byte values, one per character.
                byte[] palette = Input.ReadBytes(48);
                char[] paletteChars = new Char[48];
                for (int index = 0; index < 48; index++)
                {
                    paletteChars[index] = (char)palette[index];
                }
                pcxHeader.palette = new string(paletteChars);
                pcxHeader.videoMode = Input.ReadByte();
                pcxHeader.colorPlanes = Input.ReadByte();
                pcxHeader.bytesPerLine = Input.ReadInt16();
                pcxHeader.paletteType = Input.ReadInt16();
                pcxHeader.shResolution = Input.ReadInt16();
                pcxHeader.svResolution = Input.ReadInt16();

                byte[] filler = Input.ReadBytes(54);
                char[] fillerChars = new Char[54];
                for (int index = 0; index < 54; index++)
                {
                    fillerChars[index] = (char)filler[index];
                }
                pcxHeader.filler = new string(fillerChars);
            }
            Input.Close();
            stream.Dispose();

            // Only the header's bits per pixel is checked; the number of colour planes is not.
            if (pcxHeader.bitsPerPixel == 1) // Then it is black and white image
                return true;
            else
                return false;
        }
        /// --------------------------------------------------------------------------------------------
        /// <summary>
        /// Reads a PCX File (1 or 8 bits per pixel) into a 24 bit Bitmap
        /// </summary>
        /// <param name="FileName">Path and Name of PCX File</param>
        /// <returns>24 bit Bitmap of the image, null if it can't be read</returns>
        //  <param name="Dither_Type">0 = none, 1 = 6x6 random color diffusion, 2 = 4x4 random color diffusion, 3 = Floyd-Steinberg</param>
        //  <param name="AutoDither">If true it will convert using Floyd-Steinberg</param>
        /// <remarks>Structure and Code adapted from http://msdn.microsoft.com/library/en-us/dnarch/html/imagehandling.asp?frame=true#imagehandling_topic3</remarks>
        /// --------------------------------------------------------------------------------------------
        public static Bitmap OpenPCXFileToBitmap(string FileName, int Dither_Type, bool AutoDither)
        {
            if (!File.Exists(FileName)) return null;

            byte[] fileContent = File.ReadAllBytes(FileName);
            PCXHeader pcxHeader = new PCXHeader();
            MemoryStream stream = new MemoryStream(fileContent);
            int fileLength = (int)stream.Length;
            BinaryReader Input = new BinaryReader(stream);

            // For a file of 128 bytes or less the header stays all zero, which gives a line length
            // of 0, so the size check below returns null.
            if (fileLength > 128) // File is longer than necessary for a header.
            {
                // Header is the first 128 bytes.
                stream.Seek(0, SeekOrigin.Begin);
                pcxHeader.manufacturer = Input.ReadByte();
                pcxHeader.version = Input.ReadByte();
                pcxHeader.encoding = Input.ReadByte();
                pcxHeader.bitsPerPixel = Input.ReadByte();
                pcxHeader.xMin = Input.ReadInt16();
                pcxHeader.yMin = Input.ReadInt16();
                pcxHeader.xMax = Input.ReadInt16();
                pcxHeader.yMax = Input.ReadInt16();
                pcxHeader.hResolution = Input.ReadInt16();
                pcxHeader.vResolution = Input.ReadInt16();

                byte[] palette = Input.ReadBytes(48);
                char[] paletteChars = new Char[48];
                for (int index = 0; index < 48; index++)
                {
                    paletteChars[index] = (char)palette[index];
                }
                pcxHeader.palette = new string(paletteChars);
                pcxHeader.videoMode = Input.ReadByte();
                pcxHeader.colorPlanes = Input.ReadByte();
                pcxHeader.bytesPerLine = Input.ReadInt16();
                pcxHeader.paletteType = Input.ReadInt16();
                pcxHeader.shResolution = Input.ReadInt16();
                pcxHeader.svResolution = Input.ReadInt16();

                byte[] filler = Input.ReadBytes(54);
                char[] fillerChars = new Char[54];
                for (int index = 0; index < 54; index++)
                {
                    fillerChars[index] = (char)filler[index];
                }
                pcxHeader.filler = new string(fillerChars);
            }
            Input.Close();
            stream.Dispose();

            // calculate width and height of image
            int imageWidth = pcxHeader.xMax - pcxHeader.xMin + 1;
            int imageHeight = pcxHeader.yMax - pcxHeader.yMin + 1;
            // One decoded line holds every colour plane, so 3 planes of 80 bytes give 240.
            int bytesPerLine = pcxHeader.colorPlanes * pcxHeader.bytesPerLine; // in bytes
            int fileBytesPerLine = bytesPerLine; // what the file holds of each line, before rounding
            int padding;
            int quotient;
            int byteBoundary = 4;

            // Round the line length up to a multiple of 4 so decoded rows line up with the bitmap
            // stride, e.g. 1 plane of 75 bytes becomes 76; the extra bytes are padding, not read.
            quotient=Math.DivRem(bytesPerLine, byteBoundary, out padding);
            if (padding > 0)
                bytesPerLine = ((bytesPerLine / byteBoundary) + 1) * byteBoundary;
            // With 1000 bytes of data after the header, at most 63,000 decoded bytes are possible.
            // A header claiming more than that, more than an int can index, or a height or line
            // length of zero or less returns null before the buffer is allocated.
            long totalImageBytes = (long)bytesPerLine * imageHeight;
            long maxDecodedBytes = (long)Math.Max(fileLength - 128, 0) * 63;   // each run yields at most 63 bytes
            if (imageHeight <= 0 || bytesPerLine <= 0 || totalImageBytes > int.MaxValue || totalImageBytes > maxDecodedBytes)
                return null;
            int numImageBytes = (int)totalImageBytes;

            if (imageWidth > 0) // Only Proceed If Valid Dimensions
            {
                // Decode Run-Length-Endcoded Image Data
                byte[] imageData = new byte[numImageBytes];
                // Only depths 1 and 8 are decoded. Any other depth, or a width of zero or less,
                // ends at the final return null.
                if (pcxHeader.bitsPerPixel == 1 || pcxHeader.bitsPerPixel == 8)
                {
                    // Initialize Counters
                    int imageIndex = 0;
                    // Decoding starts right after the 128-byte header, reading from the whole file
                    // held in memory.
                    int inputIndex = 128;

                    for (int i = 0; i < imageHeight; i++)
                    {
                        int j = 0;
                        // Each row decodes exactly fileBytesPerLine bytes, the unrounded length.
                        // Running out of data returns null instead of reading past the end.
                        while (j < fileBytesPerLine)
                        {
                            if (inputIndex >= fileLength) return null;
                            byte value = fileContent[inputIndex++]; // yes, value is incremented after being read
                            int numContinuousBytes = value;
                            // A byte with both top bits set starts a run: its low 6 bits give a
                            // count of 0 to 63, and the next byte is repeated that many times, so
                            // 0xC5 0xFF yields five 0xFF bytes. A run that crosses the end of the
                            // line is cut there and the rest of its count is dropped, so a run
                            // never spills into the next row.
                            if ((numContinuousBytes & 0xC0) == 0xC0) // Test for 11 in the 2 most-significant bits
                            {
                                numContinuousBytes &= 0x3F;     // Clear those bits
                                if (inputIndex >= fileLength) return null;
                                byte actualValue = fileContent[inputIndex++];
                                for (int k = 0; k < numContinuousBytes; k++) // no point checking against bytesPerLine, padding required
                                {
                                    imageData[imageIndex++] = actualValue;
                                    j++;
                                    if (j >= fileBytesPerLine) break;
                                }
                            }
                            else // repetition of 1 byte not required (value = single pixel, with data leading section 00 (depth 1) (or for depth 8, value 0 - 191)
                            {
                                // Any other byte, 0x00 to 0xBF, is a single literal data byte.
                                if (j <= bytesPerLine)
                                {
                                    imageData[imageIndex++] = (byte)numContinuousBytes; // ie << copy value as is
                                    j++;
                                }
                            }
                        }
                        // need padding?
                        if (j < bytesPerLine)
                        {
                            // Zero-filling each row up to the rounded length keeps row i starting
                            // at i * bytesPerLine in imageData.
                            for (; j < bytesPerLine; j++)
                                imageData[imageIndex++] = 0;
                        }
                    }
                    // Construct Bitmap of correct Depth
                    Bitmap bmp;
                    // The indexed format follows the file's depth so the decoded bytes can be
                    // copied in unchanged.
                    if (pcxHeader.bitsPerPixel == 1)
                        bmp = new Bitmap(imageWidth, imageHeight, PixelFormat.Format1bppIndexed);
                    else
                        bmp = new Bitmap(imageWidth, imageHeight, PixelFormat.Format8bppIndexed);

                    // Read Palette and create a pallete - version is Windows 3 +
                    int red, green, blue, alpha;
                    ColorPalette palette = bmp.Palette;
                    // A trailing palette is a 0x0C marker followed by 768 bytes of red, green,
                    // blue triples. The marker byte is consumed even when it does not match, and a
                    // missing or short palette leaves the bitmap's existing entries in place. For
                    // a 1-bit bitmap the loop stops after the palette's two entries.
                    if (inputIndex < fileLength)
                    {
                        if (fileContent[inputIndex++] == 0x0C && inputIndex + 768 <= fileLength) // Palette is Next
                        {
                            for (int i = 0; i < 256 && i < palette.Entries.Length; i++)
                            {
                                red = fileContent[inputIndex++];
                                green = fileContent[inputIndex++];
                                blue = fileContent[inputIndex++];
                                alpha = 255;
                                palette.Entries[i] = Color.FromArgb(alpha, red, green, blue);
                            }
                        }
                    }
                    bmp.Palette = palette;

                    Rectangle rect = new Rectangle(0, 0, imageWidth, imageHeight);
                    BitmapData bmpData = bmp.LockBits(rect, ImageLockMode.ReadWrite, bmp.PixelFormat);
                    IntPtr ptr = bmpData.Scan0;
                    int stride = bmpData.Stride;
                    // Copies at most the smaller of the decoded buffer and the locked area, which
                    // is stride times height. Rows line up only when the rounded bytesPerLine
                    // equals the stride.
                    int copyBytes = Math.Min(numImageBytes, Math.Abs(stride) * imageHeight);
                    Marshal.Copy(imageData, 0, ptr, copyBytes);
                    bmp.UnlockBits(bmpData);

                    // --- Begin Dithering //
                    int ditherType = Dither_Type;
                    if (AutoDither) ditherType = 3;      // convert Automatically using Floystelberg Dither (ditherType = 3)

                    // Indexed bitmaps cannot host a Graphics, so the image is drawn onto this
                    // 24-bit canvas, which is then dithered and cloned. The indexed bitmap is
                    // disposed once it has been drawn.
                    Bitmap bmpResult = new Bitmap(imageWidth, imageHeight, PixelFormat.Format24bppRgb);

                    Graphics GP = Graphics.FromImage(bmpResult);
                    GP.DrawImage(bmp, 0, 0, imageWidth, imageHeight);
                    GP.Dispose();
                    bmp.Dispose();
                    if (ditherType != 0) DitherImage(bmpResult, ditherType);
                    return RotatableCopy(bmpResult);
                }
            }
            return null;

        }

        /// <summary>
        /// Holds the 128-byte header fields in file order. It is filled field by field from a
        /// BinaryReader, and the two string fields carry the palette and filler bytes one per
        /// character. The marshalling attributes fix those strings at 48 and 54 characters.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private class PCXHeader
        {
            public byte manufacturer;
            public byte version;
            public byte encoding;
            public byte bitsPerPixel;
            public short xMin;
            public short yMin;
            public short xMax;
            public short yMax;
            public short hResolution;
            public short vResolution;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 48)]
            public string palette;
            public byte videoMode;
            public byte colorPlanes;
            public short bytesPerLine;
            public short paletteType;
            public short shResolution;
            public short svResolution;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 54)]
            public string filler;
        }
    }
}
