using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Threading;

namespace EZWeb.Tests
{
    /// <summary>The CUPS queue that stubs/setup.sh makes, and the file its jobs land in.</summary>
    static class LabelPrinter
    {
        public const string Queue = "LabelPrinter";
        static readonly string Output = Environment.GetEnvironmentVariable("LABEL_PRINTER_OUTPUT") ?? "/tmp/labelprinter/LabelPrinter.prn";

        /// <summary>Cancels the queue's jobs that a failed test left and empties the file.</summary>
        public static void Clear()
        {
            Run("cancel", "-a " + Queue);
            if (File.Exists(Output)) File.WriteAllBytes(Output, new byte[0]);
        }

        /// <summary>Waits until the queue holds no job, then returns the file, one char a byte.</summary>
        public static string Printed()
        {
            for (int i = 0; i < 300 && Run("lpstat", "-o " + Queue) != ""; i++) Thread.Sleep(100);
            return File.Exists(Output) ? Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Output)) : "";
        }

        public static string Run(string command, string arguments)
        {
            var start = new ProcessStartInfo(command, arguments) { RedirectStandardOutput = true, UseShellExecute = false };
            using (var process = Process.Start(start))
            {
                string output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return output.Trim();
            }
        }

        /// <summary>A BMP file whose left `black` columns are black and the rest white.</summary>
        public static string Bmp(int width, int height, int black)
        {
            string path = Path.Combine(Path.GetTempPath(), "label" + width + "x" + height + ".bmp");
            using (var bmp = new Bitmap(width, height, PixelFormat.Format24bppRgb))
            {
                for (int y = 0; y < height; y++)
                    for (int x = 0; x < width; x++)
                        bmp.SetPixel(x, y, x < black ? Color.Black : Color.White);
                bmp.Save(path, ImageFormat.Bmp);
            }
            return path;
        }

        /// <summary>
        /// A PCX file of one plane, every byte written as a run of one: each row is `row`. An 8-bit
        /// file gets a grey palette (0 black, 255 white).
        /// </summary>
        public static string Pcx(int bitsPerPixel, int width, byte[] row, int height)
        {
            string path = Path.Combine(Path.GetTempPath(), "label" + bitsPerPixel + ".pcx");
            using (var writer = new BinaryWriter(File.Create(path)))
            {
                writer.Write(new byte[] { 10, 5, 1, (byte)bitsPerPixel });
                foreach (short value in new short[] { 0, 0, (short)(width - 1), (short)(height - 1), 200, 200 })
                    writer.Write(value);
                writer.Write(new byte[49]);
                writer.Write((byte)1);
                writer.Write((short)row.Length);
                writer.Write(new byte[60]);
                for (int y = 0; y < height; y++)
                    foreach (byte b in row)
                        writer.Write(new byte[] { 0xC1, b });
                if (bitsPerPixel == 8)
                {
                    writer.Write((byte)0x0C);
                    for (int i = 0; i < 768; i++) writer.Write((byte)(i / 3));
                }
            }
            return path;
        }
    }
}
