/*
 * These tests drive GodexPrinter against a CUPS queue and read back through LabelPrinter, one char
 * per byte, the bytes that reach the queue's output file. The constructor cancels leftover jobs
 * and empties that file, so each check sees only its own test's output. Most tests go through Job,
 * which keeps the order openport, beginjob, sends, endjob, closeport. They then compare the
 * printed text with the expected commands, or parse sizes out of it.
 */
using System.IO;
using System.Text.RegularExpressions;
using Xunit;

namespace EZWeb.Tests
{
    public class GodexPrinterTests
    {
        /// <summary>
        /// xUnit makes a new instance of the class for each test, so every test gets a fresh
        /// printer and a fresh Clear.
        /// </summary>
        readonly GodexPrinter printer = new GodexPrinter();

        public GodexPrinterTests()
        {
            LabelPrinter.Clear();
        }

        void Job(System.Action send)
        {
            // endjob and closeport sit in finally, so a failing send still ends the job and frees
            // the port before the assertion error surfaces.
            Assert.True(printer.openport(LabelPrinter.Queue));
            Assert.True(printer.beginjob(50, 10, 4, 0, 3, 0));
            try
            {
                send();
            }
            finally
            {
                Assert.True(printer.endjob());
                printer.closeport();
            }
        }

        /// <summary>
        /// This is what beginjob(50, 10, 4, 0, 3, 0) emits: the first and fifth arguments go into
        /// ^Q, the third into ^S and the second into ^H.
        /// </summary>
        const string Header = "^Q50,3\n^S4\n^H10\n";

        [Fact]
        public void BeginjobSetsPaperSpeedAndDarknessForEachMode()
        {
            Assert.True(printer.openport(LabelPrinter.Queue));
            // Each pair traces to the expected text: mode 0 ignores mark 8 and gives ^Q50,3, so
            // the first job is Header itself. Mode 1 appends ",16+" or ",16-" by the sign of mark.
            // Mode 2 gives ^Q50,0,24, with the 3 replaced by 0.
            foreach (var (mode, mark) in new[] { (0, 8), (1, 16), (1, -16), (2, 24) })
            {
                Assert.True(printer.beginjob(50, 10, 4, mode, 3, mark));
                Assert.True(printer.endjob());
            }
            printer.closeport();
            Assert.Equal(Header + "^Q50,3,16+\n^S4\n^H10\n^Q50,3,16-\n^S4\n^H10\n^Q50,0,24\n^S4\n^H10\n", LabelPrinter.Printed());
        }

        [Fact]
        public void PutimageSendsTheBitmapRowsUnderAQCommand()
        {
            // At 24 pixels wide with 8 black, each row is 3 bytes, 0xFF 0 0. Black pixels are 1
            // bits, and Q10,80,3,3 gives x, y, bytes per row and rows.
            string bmp = LabelPrinter.Bmp(24, 3, 8);
            // Two bytes a line: the PCX decoder must not take the next line's bytes as padding.
            string pcx = LabelPrinter.Pcx(1, 16, new byte[] { 0x0F, 0xF0 }, 3);
            Job(() =>
            {
                Assert.True(printer.putimage(10, 80, bmp, 0));
                Assert.True(printer.putimage(0, 0, pcx, 0));
            });
            // The 16-pixel PCX becomes 2 bytes a row. Its bytes 0x0F 0xF0 arrive inverted as 0xF0
            // 0x0F.
            Assert.Equal(Header + "Q10,80,3,3\n" + "\xFF\0\0\xFF\0\0\xFF\0\0" + "Q0,0,2,3\n" + "\xF0\x0F\xF0\x0F\xF0\x0F", LabelPrinter.Printed());
        }

        [Fact]
        public void PutimageAt180TurnsABmpAndAnEightBitPcx()
        {
            string bmp = LabelPrinter.Bmp(16, 2, 8);
            byte[] row = { 0, 0, 0, 0, 0, 0, 0, 0, 255, 255, 255, 255, 255, 255, 255, 255 };
            // In the grey palette, 0 is black and 255 is white. This 8-bit row therefore draws the
            // same half-black picture as the BMP: FF 00 as bits.
            string pcx = LabelPrinter.Pcx(8, 16, row, 2);
            Job(() =>
            {
                Assert.True(printer.putimage(0, 0, bmp, 180));
                Assert.True(printer.putimage(0, 0, pcx, 180));
            });
            // Turned 180 degrees, the row FF 00 becomes 00 FF, for both files alike.
            string turned = "Q0,0,2,2\n" + "\0\xFF\0\xFF";
            Assert.Equal(Header + turned + turned, LabelPrinter.Printed());
        }

        /// <summary>The file stored by `command` (such as "~EB,LOGO"): as many bytes as it announces.</summary>
        static string Stored(string printed, string command)
        {
            // For "~EB,LOGO,1234\n", the 1234 chars after the newline are returned.
            Match stored = Regex.Match(printed, Regex.Escape(command) + @",(\d+)\n");
            Assert.True(stored.Success, command);
            return printed.Substring(stored.Index + stored.Length, int.Parse(stored.Groups[1].Value));
        }

        /// <summary>A BMP's width and height, from its header.</summary>
        static int[] BmpSize(string bmp)
        {
            // These are the low two bytes of the little-endian width at offset 18 and height at
            // offset 22.
            return new[] { bmp[18] | bmp[19] << 8, bmp[22] | bmp[23] << 8 };
        }

        [Fact]
        public void DownloadimageAt90StoresTheBmpTurned()
        {
            string bmp = LabelPrinter.Bmp(24, 16, 8);
            Job(() =>
            {
                Assert.True(printer.downloadimage(bmp, 0, "LOGO0"));
                Assert.True(printer.downloadimage(bmp, 90, "LOGO90"));
            });
            string printed = LabelPrinter.Printed();
            Assert.Equal(new[] { 24, 16 }, BmpSize(Stored(printed, "~EB,LOGO0")));
            // A 90-degree turn swaps 24x16 to 16x24.
            Assert.Equal(new[] { 16, 24 }, BmpSize(Stored(printed, "~EB,LOGO90")));
        }

        [Fact]
        public void LoadimageStoresABmpOrAMonochromePcxAsItIs()
        {
            string bmp = LabelPrinter.Bmp(24, 3, 8);
            string pcx = LabelPrinter.Pcx(1, 16, new byte[] { 0x0F, 0xF0 }, 2);
            Job(() =>
            {
                Assert.True(printer.extloadimage(bmp, "LOGO", "BMP"));
                Assert.True(printer.intloadimage(pcx, "", "BMP"));
            });
            string printed = LabelPrinter.Printed();
            Assert.StartsWith("BM", Stored(printed, "~EB,LOGO"));
            // The file is read one char per byte, matching how Printed decodes, so it can be
            // compared with the output verbatim.
            string file = new string(System.Array.ConvertAll(File.ReadAllBytes(pcx), b => (char)b));
            // The PCX passes through unchanged even though the type given is "BMP". An empty name
            // becomes label1.
            Assert.EndsWith("~IP,label1," + file.Length + "\n" + file, printed);
        }

        /// <summary>Bytes per row and rows of each bitmap sent at (x, y).</summary>
        static int[][] Bitmaps(string printed, int x, int y)
        {
            var sizes = new System.Collections.Generic.List<int[]>();
            // Each Q command at (x, y) yields [bytes per row, rows], in the order sent.
            foreach (Match q in Regex.Matches(printed, "Q" + x + "," + y + @",(\d+),(\d+)\n"))
                sizes.Add(new[] { int.Parse(q.Groups[1].Value), int.Parse(q.Groups[2].Value) });
            return sizes.ToArray();
        }

        [Fact]
        public void EcTextOutSendsTheTextAsABitmap()
        {
            Job(() => Assert.True(printer.ecTextOut(10, 20, 36, "DejaVu Sans", "Label")));
            string printed = LabelPrinter.Printed();
            int[] size = Assert.Single(Bitmaps(printed, 10, 20));
            string rows = printed.Substring(printed.IndexOf("Q10,20,") + string.Format("Q10,20,{0},{1}\n", size[0], size[1]).Length);
            // The row bytes must fill exactly the rest of the output, and at least one must be
            // nonzero, meaning some black.
            Assert.Equal(size[0] * size[1], rows.Length);
            Assert.NotEqual(new string('\0', rows.Length), rows);
        }

        [Fact]
        public void EcTextOutRAt90SwapsTheBitmapsWidthAndHeight()
        {
            Job(() =>
            {
                Assert.True(printer.ecTextOutR(0, 0, 36, "DejaVu Sans", "Label", 20, 400, 0));
                Assert.True(printer.ecTextOutR(0, 0, 36, "DejaVu Sans", "Label", 20, 400, 90));
            });
            int[][] sizes = Bitmaps(LabelPrinter.Printed(), 0, 0);
            // Turning swaps the sizes. The new bytes per row are the old rows rounded up to bytes.
            // The old width is known only in whole bytes, so new rows fall within a range: 5 bytes
            // and 40 rows give 5 bytes and 33 to 40 rows.
            Assert.Equal((sizes[0][1] + 7) / 8, sizes[1][0]);
            Assert.InRange(sizes[1][1], sizes[0][0] * 8 - 7, sizes[0][0] * 8);
        }

        [Fact]
        public void EcTextOutFineInItalicIsWider()
        {
            Job(() =>
            {
                Assert.True(printer.ecTextOutFine(0, 0, 36, "DejaVu Sans", "Label", 60, 400, 0, 0, 0, 0, 1));
                Assert.True(printer.ecTextOutFine(0, 0, 36, "DejaVu Sans", "Label", 60, 400, 0, 1, 1, 1, 1));
            });
            int[][] sizes = Bitmaps(LabelPrinter.Printed(), 0, 0);
            // The two calls differ only in the tenth to twelfth arguments, set to 1 in the second.
            Assert.True(sizes[1][0] > sizes[0][0]);
        }

        [Fact]
        public void EcTextDownloadStoresABmpUnderTheIdOrACountedName()
        {
            Job(() =>
            {
                Assert.True(printer.ecTextDownload(36, "DejaVu Sans", "Label", 20, 400, 0, "NAME"));
                Assert.True(printer.ecTextDownload(36, "DejaVu Sans", "Label", 20, 400, 0, ""));
            });
            string printed = LabelPrinter.Printed();
            Match stored = Regex.Match(printed, @"~IB,NAME,(\d+)\nBM");
            Assert.True(stored.Success);
            // Index plus Length minus 2 points at "BM", so adding the stored length lands on the
            // second download. That download has an FA name with a count.
            Assert.Matches(@"^~IB,FA\d+,\d+\nBM", printed.Substring(stored.Index + stored.Length - 2 + int.Parse(stored.Groups[1].Value)));
        }

        [Fact]
        public void GetjobcountCountsTheJobsWaitingInTheQueue()
        {
            // A disabled queue holds jobs, so the two empty jobs wait and can be counted.
            LabelPrinter.Run("cupsdisable", LabelPrinter.Queue);
            try
            {
                Job(() => { });
                Job(() => { });
                Assert.True(printer.openport(LabelPrinter.Queue));
                Assert.Equal(2, printer.getjobcount());
            }
            finally
            {
                // The queue is re-enabled even on failure, so later tests are not left with a
                // stopped queue.
                LabelPrinter.Run("cupsenable", LabelPrinter.Queue);
            }
            // Printed waits until the queue drains, after which the count is 0.
            LabelPrinter.Printed();
            Assert.Equal(0, printer.getjobcount());
            printer.closeport();
        }

        [Fact]
        public void GetjobcountIsZeroForANameThatIsNoQueue()
        {
            // openport fails here, yet getjobcount still answers 0 rather than throwing.
            printer.openport("NoSuchPrinter");
            Assert.Equal(0, printer.getjobcount());
        }

        [Fact]
        public void OpenportRefusesAnUnknownPrinter()
        {
            Assert.False(printer.openport("NoSuchPrinter"));
        }

        [Fact]
        public void CallsWithoutAnOpenPortFailAndPrintNothing()
        {
            // Without openport, each call returns false and nothing reaches the file.
            Assert.False(printer.beginjob(50, 10, 4, 0, 3, 0));
            Assert.False(printer.sendcommand("^L\r\n"));
            Assert.False(printer.putimage(10, 80, LabelPrinter.Bmp(24, 3, 8), 0));
            Assert.False(printer.extloadimage(LabelPrinter.Bmp(24, 3, 8), "LOGO", "BMP"));
            Assert.Equal("", LabelPrinter.Printed());
        }
    }
}
