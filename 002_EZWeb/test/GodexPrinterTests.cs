using System.IO;
using Xunit;

namespace EZWeb.Tests
{
    public class GodexPrinterTests
    {
        readonly GodexPrinter printer = new GodexPrinter();

        public GodexPrinterTests()
        {
            LabelPrinter.Clear();
        }

        void Job(System.Action send)
        {
            Assert.True(printer.openport(LabelPrinter.Queue));
            Assert.True(printer.beginjob(50, 10, 4, 0, 3, 0));
            send();
            Assert.True(printer.endjob());
            printer.closeport();
        }

        const string Header = "^Q50,3\n^S4\n^H10\n";

        [Fact]
        public void BeginjobSetsPaperSpeedAndDarknessForEachMode()
        {
            Assert.True(printer.openport(LabelPrinter.Queue));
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
            string bmp = LabelPrinter.Bmp(24, 3, 8);
            Job(() => Assert.True(printer.putimage(10, 80, bmp, 0)));
            Assert.Equal(Header + "Q10,80,3,3\n" + "\xFF\0\0\xFF\0\0\xFF\0\0", LabelPrinter.Printed());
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
            string stored = printed.Substring(printed.IndexOf("~EB,LOGO,"));
            int length = int.Parse(stored.Substring(9, stored.IndexOf('\n') - 9));
            Assert.StartsWith("BM", stored.Substring(stored.IndexOf('\n') + 1, length));
            string file = new string(System.Array.ConvertAll(File.ReadAllBytes(pcx), b => (char)b));
            Assert.EndsWith("~IP,label1," + file.Length + "\n" + file, printed);
        }

        [Fact]
        public void GetjobcountCountsTheJobsWaitingInTheQueue()
        {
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
                LabelPrinter.Run("cupsenable", LabelPrinter.Queue);
            }
            LabelPrinter.Printed();
            Assert.Equal(0, printer.getjobcount());
            printer.closeport();
        }

        [Fact]
        public void GetjobcountIsZeroForANameThatIsNoQueue()
        {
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
            Assert.False(printer.beginjob(50, 10, 4, 0, 3, 0));
            Assert.False(printer.sendcommand("^L\r\n"));
            Assert.False(printer.putimage(10, 80, LabelPrinter.Bmp(24, 3, 8), 0));
            Assert.False(printer.extloadimage(LabelPrinter.Bmp(24, 3, 8), "LOGO", "BMP"));
            Assert.Equal("", LabelPrinter.Printed());
        }
    }
}
