/*
 * Drives a label printer through the Windows spooler, sending raw command text and 1-bit image
 * data to one printer handle held by the instance. The intended order is openport, then beginjob
 * (starts a RAW document and page and sends label length, speed and darkness), then any number of
 * sendcommand, text or image calls, then endjob and closeport. Text is drawn with GDI+ into a
 * bitmap, stretched to the requested size, rotated, reduced to one bit per pixel and sent as a
 * positioned bitmap command. Image downloads send a store command carrying a byte count, then
 * exactly that many bytes. Failures are caught and reported as false instead of thrown.
 */
using System;
using System.Drawing;

using System.Printing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Drawing.Text;


namespace EZWeb
{
    /// <summary>
    /// The instance owns at most one open printer handle at a time, while the job counter and the
    /// download name counter are static and so shared by every instance in the process.
    /// </summary>
    public class GodexPrinter
    {

        /// <summary>
        /// The fields are laid out in declared order; with one byte per character the two strings
        /// make the record 128 bytes (4 bytes, 6 shorts, 48, 2 bytes, 4 shorts, 54).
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


        // Structure and API declarions:
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]

        private class DOCINFOA
        {
            /// <summary>
            /// Each string is marshalled as a pointer to an ANSI string, in the order
            /// StartDocPrinter level 1 expects; a field left null is passed as a null pointer.
            /// </summary>
            [MarshalAs(UnmanagedType.LPStr)]
            public string pDocName;
            [MarshalAs(UnmanagedType.LPStr)]
            public string pOutputFile;
            [MarshalAs(UnmanagedType.LPStr)]
            public string pDataType;
        }

        #region Logfont
        /// <summary>
        /// Sequential layout filled by Font.ToLogFont and read back by FontFromLogFont; the face
        /// name is a fixed 32-character buffer.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]


        private class tagLOGFONT
        {
            /// <summary>
            /// The field order and sizes follow the Win32 LOGFONT layout, because Font.ToLogFont
            /// writes into this object by position rather than by name.
            /// </summary>
            public int lfHeight = 0;
            public int lfWidth = 0;
            public int lfEscapement = 0;
            public int lfOrientation = 0;
            public int lfWeight = 0;
            public byte lfItalic = 0;
            public byte lfUnderline = 0;
            public byte lfStrikeOut = 0;
            public byte lfCharSet = 0;
            public byte lfOutPrecision = 0;
            public byte lfClipPrecision = 0;
            public byte lfQuality = 0;
            public byte lfPitchAndFamily = 0;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
            public string lfFaceName = null;
        }

        /// <summary>
        /// The Font that a tagLOGFONT describes: face, height in pixels, bold from weight 700 up,
        /// italic, underline and strikeout. Font.FromLogFont takes only Mono's own LOGFONT type.
        /// </summary>
        private static Font FontFromLogFont(tagLOGFONT Logfont)
        {
            // Only weight, italic, underline, strikeout, face name and height are read here, so
            // charset, width, escapement, orientation, quality and precision set by the callers
            // have no effect on the returned Font. Example: weight 700, italic 1 gives Bold |
            // Italic; weight 400 gives Regular.
            FontStyle style = FontStyle.Regular;
            if (Logfont.lfWeight >= 700) style |= FontStyle.Bold;
            if (Logfont.lfItalic != 0) style |= FontStyle.Italic;
            if (Logfont.lfUnderline != 0) style |= FontStyle.Underline;
            if (Logfont.lfStrikeOut != 0) style |= FontStyle.Strikeout;
            // Callers store the wanted height as a negative number, so negating it yields a
            // positive pixel size: lfHeight -32 gives a 32-pixel font.
            return new Font(Logfont.lfFaceName, -Logfont.lfHeight, style, GraphicsUnit.Pixel);
        }
        #endregion



        /// <summary>
        /// The ANSI entry point is named exactly, so the printer name is marshalled as an ANSI
        /// string; SetLastError lets Marshal.GetLastWin32Error read the failure code afterwards.
        /// </summary>
        [DllImport("winspool.Drv", EntryPoint = "OpenPrinterA", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool OpenPrinter([MarshalAs(UnmanagedType.LPStr)] string szPrinter, out IntPtr hPrinter, IntPtr pd);

        [DllImport("winspool.Drv", EntryPoint = "ClosePrinter", SetLastError = true, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool ClosePrinter(IntPtr hPrinter);

        /// <summary>
        /// Level 1 tells the spooler the structure is DOC_INFO_1; its data type "RAW" makes the
        /// spooler pass the bytes to the printer without rendering them.
        /// </summary>
        [DllImport("winspool.Drv", EntryPoint = "StartDocPrinterA", SetLastError = true, CharSet = CharSet.Ansi, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool StartDocPrinter(IntPtr hPrinter, Int32 level,
          [In, MarshalAs(UnmanagedType.LPStruct)] DOCINFOA di);


        [DllImport("winspool.Drv", EntryPoint = "EndDocPrinter", SetLastError = true, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool EndDocPrinter(IntPtr hPrinter);

        [DllImport("winspool.Drv", EntryPoint = "StartPagePrinter", SetLastError = true, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool StartPagePrinter(IntPtr hPrinter);

        [DllImport("winspool.Drv", EntryPoint = "EndPagePrinter", SetLastError = true, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool EndPagePrinter(IntPtr hPrinter);

        /// <summary>
        /// dwCount bytes are read from the unmanaged pointer; dwWritten reports how many the
        /// spooler accepted.
        /// </summary>
        [DllImport("winspool.Drv", EntryPoint = "WritePrinter", SetLastError = true, ExactSpelling = true, CallingConvention = CallingConvention.StdCall)]
        private static extern bool WritePrinter(IntPtr hPrinter, IntPtr pBytes, Int32 dwCount, out Int32 dwWritten);


        /// <summary>
        /// Numbers the spool documents as "Godex Job N"; endjob raises it, and because it is static
        /// the numbering continues across instances.
        /// </summary>
        private static int iJobCount=0;

        /// <summary>
        /// Zero means no port is open; every public operation that talks to the printer checks this
        /// before doing anything.
        /// </summary>
        IntPtr hPrinter = new IntPtr(0);

        /// <summary>
        /// Set by openport, even when opening fails, and compared with queue full names by
        /// getjobcount.
        /// </summary>
        private string printer_name;
        /// <summary>
        /// Suffix for generated download names "FA0", "FA1", ...; static, so names stay distinct
        /// across instances within one process run.
        /// </summary>
        private static int downloadFontcount=0;

        public GodexPrinter()
        {
            hPrinter = new IntPtr(0);

        }

        #region "OpenPort"
        /// <summary>
        /// 打開指定的印表機，即從指定的印表機獲取一個句柄。
        /// 
        /// </summary>
        /// <param name="szPrinterName">印表機的名字</param>
        /// <returns>true-成功/false-失敗</returns>
        public bool openport(string szPrinterName)
        {
            // The Win32 error code is read on failure but the caller only receives false.
            Int32 lError = 0;

            try
            {

                // Normalize converts the name to Unicode form C, so the stored name and the name
                // passed to OpenPrinter are the same canonical string.
                printer_name = szPrinterName.Normalize();

                // On success the handle lands in the hPrinter field, which every later job,
                // command and image call writes through.
                if (OpenPrinter(szPrinterName.Normalize(), out hPrinter, IntPtr.Zero))
                {

                    return true;
                }
                else
                {
                    lError = Marshal.GetLastWin32Error();
                    return false;
                }


            }
            catch (Exception)
            {
                return false;
            }

     
        }
        #endregion

        #region "ClosePort"
        /// <summary>
        /// 關閉已打開的印表機。
        /// 
        /// </summary>

        public void closeport()
        {
            if (hPrinter != IntPtr.Zero)
            {
                // The handle is reset to zero after closing, so later calls see the port as closed.
                ClosePrinter(hPrinter);
                hPrinter = IntPtr.Zero;
            }

        }

        #endregion

        #region "BeginJob"
        /// <summary>
        /// 啓動一個標籤列印作業
        /// 
        /// </summary>
        /// LabelLength  - 標籤的長度 (mm);
        /// Darkness  - 标签的灰度或璃度 (如 0.0 ~ 30.0) ;
        /// Speed  - 打印机标签的打印速度，以 cm/sec (如2.0 _ 6.0) ;
        /// Mode  - 打印机列印标签用的感应模式 (0=连续纸 - Continuous , 1=间隙纸 - Gap/Notch Sense , 2=黑标纸 - Black Mark Sense) ;
        /// Gap  - 间隙纸用的标签间隙大小 (0=连续纸模式)  ;

        /// BlackMark  - 黑标纸用的标签黑标位移量 (如 Pitch_Offset_mm * 8 = dots) ;
        /// <returns>true-成功/false-失敗</returns>
        public bool beginjob(int LabelLength, int Darkness, int Speed, int Mode, int Gap, int BlackMark)
        {
            // The document is started first, then the page, and only then is the setup text sent;
            // every later write lands in this page until endjob closes it.
            bool bSuccess = false;
            try
            {
                //新建用來儲存指令集用的 StringBule類別
                StringBuilder sb = new StringBuilder();
                //新建一個 DOCINFOA類別來記錄列印的文件資訊
                DOCINFOA di = new DOCINFOA();
                //設定列印用的格式的類別資訊
                di.pDataType = "RAW";
                //設定列印用的 Label 的類別名稱 , iJobCount為全域變數
                di.pDocName = "Godex Job " + iJobCount;

                //若指定的印表機有在Windows的印表機列表上
                if (hPrinter != IntPtr.Zero)
                {
                    //開始列印
                    if (StartDocPrinter(hPrinter, 1, di))
                    {
                        // A document opened but with a page that failed to start leaves bSuccess
                        // false, so the endjob call below still ends the document.
                        if (StartPagePrinter(hPrinter))
                        {
                            //設定傳送到List給印表機的指令集
                            //設定 標籤長度 及 標籤間隔長度
                            switch (Mode)
                            {
                                // Gap mode: the sign of BlackMark becomes a trailing + or -, its
                                // size the number. Example: LabelLength 50, Gap 3, BlackMark 2
                                // gives "^Q50,3,2+"; BlackMark -2 gives "^Q50,3,2-"; BlackMark 0
                                // gives "^Q50,3,0-".
                                case 1:
                                    //使用間隙紙
                                    if (BlackMark > 0)
                                    {
                                        sb.AppendFormat("^Q{0},{1},{2}{3}\n", LabelLength, Gap, Math.Abs(BlackMark), '+');
                                    }
                                    else
                                    {
                                        sb.AppendFormat("^Q{0},{1},{2}{3}\n", LabelLength, Gap, Math.Abs(BlackMark), '-');
                                    }
                                    break;
                                // Black-mark mode forces the gap field to 0 and passes BlackMark
                                // with its sign: LabelLength 50, BlackMark -16 gives "^Q50,0,-16".
                                case 2:
                                    //使用黑色間隔紙
                                    sb.AppendFormat("^Q{0},0,{1}\n", LabelLength, BlackMark);
                                    break;
                                // Any mode other than 1 or 2 is treated as continuous paper and
                                // sends only length and gap, e.g. "^Q50,3".
                                case 0:
                                default:
                                    //使用連續紙
                                    sb.AppendFormat("^Q{0},{1}\n", LabelLength, Gap);
                                    break;
                            }

                            //設定標籤列印速度
                            sb.AppendFormat("^S{0}\n", Speed);
                            //設定標籤列印灰度
                            sb.AppendFormat("^H{0}\n", Darkness);

                            //通知列印列表上是否OK!!
                            if (SendStringToPrinter(sb.ToString()))
                                bSuccess = true;
                        }
                    }
                }

                //若是列印列表上有任何問題
                if (!bSuccess)
                {
                    // Ends whatever page and document were started so the spooler is not left with
                    // an open job; with no handle open endjob does nothing to the printer but
                    // still raises iJobCount.
                    endjob();
                }
                return bSuccess;

            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion

        #region "EndJob"
        /// <summary>

        /// 結束一個標籤列印作業。
        /// </summary>
        /// <returns>true-成功/false-失敗</returns>

        public bool endjob()
        {

            // If EndPagePrinter fails, the document is still ended, but the job counter is not
            // raised.
            if (hPrinter != IntPtr.Zero)
            {
                // The page must end before the document; ending the document here even after a
                // page failure keeps the spooler job from staying open.
                if (!EndPagePrinter(hPrinter))
                {
                    EndDocPrinter(hPrinter);
                    return false;
                }

                if (!EndDocPrinter(hPrinter))
                {
                    return false;
                }

            }
            // Reached also when no handle is open, so a failed beginjob or sendcommand without a
            // port still advances the counter.
            iJobCount++;
            return true;

        }
        #endregion
        #region "SendBytesToPrinter"
        /// <summary>
        /// 透過Win32 API程式來和印表機作資料及指令溝通。
        /// </summary>

        /// <param name="pBytes">要寫到印表機的記憶體指標(pointer)</param>
        /// <param name="dwCount">要寫到印表機的資料量(以Byte為單位)</param>
        /// <returns>true-成功 / false-失敗</returns>
        private bool SendBytesToPrinter(IntPtr pBytes, Int32 dwCount)
        {
            Int32 dwError = 0, dwWritten = 0;

            bool bSuccess = false;
            try
            {
                // Writes through the instance handle, so data only reaches a page when beginjob
                // has started one.
                bSuccess = WritePrinter(hPrinter, pBytes, dwCount, out dwWritten);
                if (!bSuccess)
                {
                    dwError = Marshal.GetLastWin32Error();
                }

                return bSuccess;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion

        #region "SendStringToPrinter"

        /// <summary>

        /// 傳送字串到印表機。
        /// </summary>
        /// <param name="szString">字串資料</param>
        /// <returns>true-成功／false-失敗</returns>

        private bool SendStringToPrinter(string szString)
        {
            // Converts the string to an ANSI copy in unmanaged memory, writes it through the open
            // job and frees the copy whether or not the write succeeded.
            IntPtr pBytes;
            Int32 dwCount;
            bool bRC = false;
            //設定資料長度
            // in ANSI bytes, as copied below: on a multibyte code page more than the characters.
            dwCount = Encoding.Default.GetByteCount(szString);
            //取得字串所配置到Unmanagement Memory位置
            pBytes = Marshal.StringToCoTaskMemAnsi(szString);
            //將Memory裏的資料送往印表機
            bRC = SendBytesToPrinter(pBytes, dwCount);
            //釋放相關聯的 Unmanagement Memory 位置
            Marshal.FreeCoTaskMem(pBytes);
            // The count taken from GetByteCount excludes the terminating null that
            // StringToCoTaskMemAnsi appends, so that null is never sent to the printer.
            return bRC;

        }

        #endregion

        #region "SendMemoryStreamToPrinter"

        /// <summary>
        /// 傳送"MemoryStream"檔案到印表機。
        /// </summary>
        /// <param name="stream">"Stream"格式資料</param>

        /// <returns>true-成功／false-失敗</returns>

        private bool SendMemoryStreamToPrinter(MemoryStream stream)
        {

            // ToArray copies the whole stream regardless of its Position, so callers need not
            // rewind after Image.Save; a stream over int.MaxValue bytes makes Convert.ToInt32
            // throw and the method return false.
            try
            {
                //預設為 false 未完成
                bool bRC = false;
                //宣告一個 IntPtr 類別
                IntPtr pBytes = new IntPtr(0);
                //取得 "stream" 類別的長度
                Int32 dwCount = Convert.ToInt32(stream.Length);
                //設定 byte array "br" 的總數量
                Byte[] br = stream.ToArray();
                //分配一個指定大小的記憶體區塊
                pBytes = Marshal.AllocCoTaskMem(dwCount);
                //由指定的陣列(array)至位於非受控記憶體的指標(pointer)上複製資料。
                Marshal.Copy(br, 0, pBytes, dwCount);
                //傳送資料到印表機
                bRC = SendBytesToPrinter(pBytes, dwCount);
                //釋放類別 "pBytes" 從 Unmanaged memory 上所分配的記憶體數量
                Marshal.FreeCoTaskMem(pBytes);
                return bRC;
            }
            catch (Exception)
            {

                return false;
            }
        }
        #endregion

        #region "SendByteArrayStreamToPrinter"

        /// <summary>
        /// Copies the array into unmanaged memory and writes it through the open job; a null array
        /// throws inside the try and returns false.
        /// </summary>
        private bool SendByteArrayStreamToPrinter(byte [] bytes)
        {

            //設定資料長度

            try
            {

                //預設為 false 未完成
                bool bRC = false;
                //宣告一個 IntPtr 類別
                IntPtr pBytes = new IntPtr(0);



                //取得 byte array 的資料長度
                Int32 dwCount = bytes.Length;


                //分配一個指定大小的記憶體區塊
                pBytes = Marshal.AllocCoTaskMem(dwCount);
                //由指定的陣列(array)至位於非受控記憶體的指標(pointer)上複製資料。
                Marshal.Copy(bytes, 0, pBytes, dwCount);
                //傳送資料到印表機
                bRC = SendBytesToPrinter(pBytes, dwCount);
                //釋放類別 "pBytes" 從 Unmanaged memory 上所分配的記憶體數量
                Marshal.FreeCoTaskMem(pBytes);
                return bRC;
            }
            catch (Exception)
            {

                return false;
            }


 
 

        }
        #endregion

        #region "SendBitmapToPrinter"

        /// <summary>

        /// 傳送圖片檔案到印表機。
        /// 
        /// </summary>

        /// <param name="HoriPos">圖片的水平列印位置</param>
        /// <param name="VertPos">圖片的垂直列印位置</param>
        /// <param name="bmpSource">來源圖片檔</param>
        /// <param name="Invese">0: 正色 / 1: 反色</param>
        /// <returns>true-成功/false-失敗</returns>
        private bool SendBitmapToPrinter(int HoriPos, int VertPos, Bitmap bmpSource, int Invese)
        {
            // Sends a "Q" command giving position, row width in bytes and height, then the packed
            // pixel rows; Invese 0 sends the bits as stored and any other value flips every bit.
            try
            {
                //若來源的圖片檔圖素格式不是 1bit 則反回 false
                if (bmpSource.PixelFormat != PixelFormat.Format1bppIndexed)
                {
                    return false;
                }

                //取得來源圖片檔的寬與高
                int iWidth = bmpSource.Width;
                // Only the 1-bit indexed format gets this far, so each byte holds eight pixels.
                int iHeight = bmpSource.Height;
                //設定一個 IntPtr 用來指定來源圖片檔的資料記憶體位置
                IntPtr Scan0;
                // The whole bitmap is locked read-only; the lock is released after the data has
                // been written to the printer.
                Rectangle rect = new Rectangle(0, 0, bmpSource.Width, bmpSource.Height);
                //設定來源圖片檔的存取方式及新增那些欲轉檔的圖素格式
                BitmapData bmpdata = bmpSource.LockBits(rect, ImageLockMode.ReadOnly, bmpSource.PixelFormat);
                //取得來源圖片檔的資料記憶體位置
                Scan0 = bmpdata.Scan0;
                //計算取得來源圖片檔的資料量
                int bytes = bmpdata.Stride * bmpSource.Height;
                //設定來源圖片檔用的byte array
                byte[] rgbValues = new byte[bytes];
                //設定欲輸出的港模用的 byte array
                byte[] rgbValues1 = new byte[bytes];
                //設定欲傳遞至印表機的指令集
                string strCommand = string.Format("Q{0},{1},{2},{3}\n", HoriPos, VertPos, (iWidth + 7) / 8, bmpSource.Height);
                //傳送指令集到印表機
                SendStringToPrinter(strCommand);
                //複製來源圖片檔的資料量到指定的 byte array。
                System.Runtime.InteropServices.Marshal.Copy(Scan0, rgbValues, 0, bytes);

                // The command text must go out before the pixel bytes, since the byte count the
                // printer reads is fixed by the width and height in that command.
                int counter = 0;
                int i_addr = 0;
                int j;
                // Rows in the locked buffer are Stride bytes apart, padded to a multiple of 4;
                // this loop keeps only (width + 7) / 8 bytes per row. Example: width 20, height 10
                // gives 3 bytes per row, 30 bytes in all, while the source rows are 4 bytes apart.
                for (counter = 0; counter < bmpSource.Height; counter++)
                {
                    i_addr = counter * bmpdata.Stride;
                    // Rounding up with + 7 keeps partial bytes: a 17-pixel row needs (17 + 7) / 8
                    // = 3 bytes.
                    for (j = 0; j < (iWidth + 7) / 8; j++)
                    {
                        if (Invese == 0)
                        {
                            rgbValues1[j + counter * ((iWidth + 7) / 8)] = rgbValues[i_addr + j];
                        }
                        else
                        {
                            // XOR with 0xffff and casting to byte keeps the low eight bits with
                            // each bit flipped: 0x0F becomes 0xFFF0 and then 0xF0.
                            rgbValues1[j + counter * ((iWidth + 7) / 8)] = (byte)(rgbValues[i_addr + j] ^ 0xffff);
                        }
                    }
                }

                //設定傳遞欲列印資料到印表機的起始記憶體位置
                IntPtr lp_rgbValues1 = new IntPtr(0);
                //設定完整的list資料相對應的記憶體容量
                int i_bytes = ((iWidth + 7) / 8) * bmpSource.Height;
                // 分配一個指定大小的記憶體區塊
                lp_rgbValues1 = Marshal.AllocCoTaskMem(i_bytes);
                // 由指定的陣列(array)至位於非受控記憶體的指標(pointer)上複製資料。
                Marshal.Copy(rgbValues1, 0, lp_rgbValues1, i_bytes);
                //宣告 Output變數，來存取成功資料傳遞至印表機後反回來的狀態。
                bool Output = SendBytesToPrinter(lp_rgbValues1, i_bytes);
                //釋放類別 "lp_rgbValues1" 從 Unmanaged memory 上所分配的記憶體數量
                Marshal.FreeCoTaskMem(lp_rgbValues1);
                //解除 Bitmap 在記憶體狀態的物件
                bmpSource.UnlockBits(bmpdata);
                return Output;

            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion


        #region "SendCommand"
        /// <summary>
        /// 傳送控制碼至印表機
        /// <param name="Commands">控制碼列表</param>
        /// <returns>true-成功 / false-失敗</returns>
        /// </summary>
        public bool sendcommand(string Commands)
        {
            // Sends the text as given with no added line ending; on failure, or with no port open,
            // endjob closes the current page and document, so the caller must call beginjob again
            // before sending more.
            bool bsuccess = false;

            if (hPrinter != IntPtr.Zero)
            {
                if (SendStringToPrinter(Commands))
                    bsuccess = true;
            }

            if (!bsuccess)
            {
                endjob();
            }

            return bsuccess;
        }
        #endregion

        #region "IntLoadImage"
        /// <summary>
        /// 載入指定的圖片檔至印表機主記憶體。
        /// </summary>
        /// <param name="FileName">欲下載的圖片(多色背景階)檔名(可用副檔名如"BMP"/"PCX"/"PNG"等)</param>
        /// <param name="ID_Name">欲下載的字串代號(最多8個字母命名)</param>
        /// <param name="Image_Type">欲下載的圖片格式類型("IGP","BMP",IMG")都是指定成"BMP"</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool intloadimage(string FileName, string ID_Name, string Image_Type)
        {
            // Memory position 0 and angle 0: the file goes to the printer's internal memory under
            // ID_Name, unrotated.
            if (hPrinter != IntPtr.Zero)
            {

                return loadimage(FileName, ID_Name, Image_Type, 0, 0);
            }
            else
                return false;
        }

        #endregion

        #region "ExtLoadImage"

        /// <summary>
        /// 載入指定的圖片檔至印表機快閃記憶體。
        /// </summary>
        /// <param name="FileName">欲下載的圖片(多色背景階)檔名(可用副檔名如"BMP"/"PCX"/"PNG"等)</param>
        /// <param name="ID_Name">欲下載的字串代號(最多8個字母命名)</param>
        /// <param name="Image_Type">欲下載的圖片格式類型("IGP","BMP",IMG")都是指定成"BMP"</param>
        /// <returns>true-成功／false-失敗</returns>

        public bool extloadimage(string FileName, string ID_Name, string Image_Type)
        {
            // Same as intloadimage but with memory position 1, so loadimage sends the ~E… store
            // commands instead of ~I….
            if (hPrinter != IntPtr.Zero)
            {

                return loadimage(FileName, ID_Name, Image_Type, 1, 0);
            }
            else
                return false;
        }

        #endregion

        #region "eCtextOutText(打印文字呑直接打印系統字型)(固定模式)"

        /// <summary>
        /// 指定印表機列印出文字描述語言
        /// </summary>
        /// <param name="HoriPos">列印文字的放置水平位置</param>
        /// <param name="VertPos">列印文字的放置垂直位置</param>
        /// <param name="TextHeight">列印文字的高度</param>
        /// <param name="FontName">Windows字型系統裏的字型名稱(如 "Arial" / "細明體" / "標楷體)</param>
        /// <param name="Data">欲列印出的文字描述</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool ecTextOut(int HoriPos, int VertPos, int TextHeight, string FontName, string Data) 
        {
            // Renders Data in upright, regular style at TextHeight pixels high with no width
            // stretching, then prints it at the given position with Invese 1, so every bit is
            // flipped in SendBitmapToPrinter.
            bool output = false;
            ///*
            ///*宣告tagLOGFONT類別的物件
            ///*微軟Windows系統中，每一個字型所用來描述Glyph的模板
            ///*

            //宣告方正的標示
            int Italic = 0;
            //宣告沒有刪除線的標示
            int Strikeout = 0;
            //宣告沒有下底線的標示
            int Underlined = 0;
            //設定反色模式的標示
            int Invese = 1;

            // With no port open nothing is drawn and false is returned at once.
            if (hPrinter == IntPtr.Zero)
            {
                return false;
            }
            else
            {
                // An unknown FontName makes the FontFamily constructor throw, which the catch
                // turns into false.
                try
                {
                    //設定字型檔 FontFamily (fontFamily屬性不為空)
                    FontFamily fontFamily1 = new FontFamily(FontName);

                    //建立字型物件，ft 用來對應程式上的和Windows系統裏的字型
                    Font ft = new Font(fontFamily1, TextHeight);
                    //設定Windows的LogFont


                    tagLOGFONT Logfont = new tagLOGFONT();
                    // The first Font serves only to have ToLogFont fill Logfont, including the
                    // face name; it is disposed once Logfont is adjusted and replaced by the
                    // pixel-sized Font rebuilt from it.
                    ft.ToLogFont(Logfont);

                    //設定好Windows的Logfont的參數
                    Logfont.lfHeight = -1 * TextHeight;
                    // Of these settings only height, italic, strikeout and underline are read back
                    // by FontFromLogFont; the rest stay in the record without changing the rebuilt
                    // Font.
                    Logfont.lfPitchAndFamily = 0;
                    Logfont.lfCharSet = 1;
                    Logfont.lfClipPrecision = 0;
                    Logfont.lfItalic = (byte)Italic;
                    Logfont.lfOutPrecision = 0;
                    Logfont.lfQuality = 0;
                    Logfont.lfStrikeOut = (byte)Strikeout;
                    Logfont.lfUnderline = (byte)Underlined;

                    ft.Dispose();
                    // The rebuilt Font is TextHeight pixels high because lfHeight was set to
                    // -TextHeight.
                    ft = FontFromLogFont(Logfont);

                    fontFamily1.Dispose();
                    string firstString;
                    // The first character serves as a reference glyph for the height ratio; "A"
                    // stands in when Data is empty so that measurement still has text, but an
                    // empty Data still measures 0 wide, so the bitmap constructor throws and false
                    // is returned.
                    if (Data.Length != 0)
                        firstString = Data.Substring(0, 1);
                    else
                        firstString = "A";


                    // TextRenderer measures with GDI and includes padding, so these sizes run
                    // somewhat larger than the glyphs themselves.
                    int iWidth = TextRenderer.MeasureText(Data, ft).Width;
                    int iHeight = TextRenderer.MeasureText(Data, ft).Height;
                    int iOne_chr_Width = TextRenderer.MeasureText(firstString, ft).Width;
                    int iOne_chr_Height = TextRenderer.MeasureText(firstString, ft).Height;

                    // Ratio of wanted height to measured single-glyph height. Example: TextHeight
                    // 40 and a measured glyph height of 46 give 0.87, so a measured line height of
                    // 46 becomes (int)(46 * 0.87) = 40.
                    float fySize = (float)TextHeight / (float)iOne_chr_Height;

                    // Italic is fixed at 0 in this method, so the extra third of a glyph width for
                    // slanted text is not added here.
                    if (Italic == 1)
                        iWidth += iOne_chr_Width / 3;
                    // Only the height is scaled here; the width keeps the measured value of the
                    // whole string.
                    iHeight = (int)(iHeight * fySize);



                    // The 24-bit bitmap is the drawing surface; it is cleared to white so the
                    // later 1-bit conversion sees black text on white.
                    Bitmap bmpSource1 = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                    Graphics g = Graphics.FromImage(bmpSource1);
                    SolidBrush brush = new SolidBrush(Color.Black);
                    g.Clear(Color.White);

                    //將文字加到路徑的最後一個線段上
                    GraphicsPath gp = new GraphicsPath();
                    // The em size only sets the path's initial scale; the matrix below stretches
                    // the path to fill the bitmap, so the final size comes from iWidth and
                    // iHeight.
                    gp.AddString(Data, ft.FontFamily, (int)(ft.Style), ft.SizeInPoints, new System.Drawing.Point(0, 0), new StringFormat());
                    System.Drawing.RectangleF rectf = gp.GetBounds();
                    PointF[] destPara = { new PointF(0, 0), new PointF(iWidth, 0), new PointF(0, iHeight) };
                    // Maps the path's bounding rectangle onto the parallelogram with corners
                    // (0,0), (iWidth,0) and (0,iHeight), i.e. the whole bitmap, so the glyph
                    // outlines fill it edge to edge with padding removed.
                    Matrix matrix = new Matrix(rectf, destPara);
                    g.Transform = matrix;
                    g.FillPath(brush, gp);
                    g.Dispose();
                    //**************************
                    //設定點陣圖的列印寬與高
                    Bitmap bmpSource2 = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                    Graphics g1 = Graphics.FromImage(bmpSource2);
                    // Angle 0 is passed, so the second bitmap keeps the same size and orientation
                    // as the first.
                    ImageAccess.GraphicsRotation(g1, 0, iWidth, iHeight);
                    g1.DrawImage(bmpSource1, 0, 0);
                    // The result must be 1-bit indexed, or SendBitmapToPrinter returns false
                    // without sending anything.
                    Bitmap bmpSource = ImageAccess.AnyBitmapTo1Bits(bmpSource2);

                    // Invese 1 makes SendBitmapToPrinter flip every bit of the converted image
                    // before sending it.
                    output = SendBitmapToPrinter(HoriPos, VertPos, bmpSource, Invese);

                    matrix.Dispose();
                    gp.Dispose();
                    ft.Dispose();
                    brush.Dispose();
                    g1.Dispose();
                    bmpSource1.Dispose();
                    bmpSource2.Dispose();
                    bmpSource.Dispose();
                    return output;
                }
                catch (Exception)
                {

                    return false;
                }
            }
        }
        #endregion

        #region "GetJobCountt(取得印表機的工作數量)"

        /// <summary>
        /// 取得指定印表機的工作數量。
        /// </summary>
        /// <returns>大於等於0的整數</returns>

        public int getjobcount()
        {

            // Finds the local spooler queue whose full name equals the name given to openport and
            // returns its job count; with no match, no openport call, or any exception the result
            // is 0.
            int count = 0;

            try
            {
                //使用 System.Printing Namespace

                //宣告並啟始化一個 "PrintServer" 類別。
                PrintServer ps = new PrintServer();
                //取得印表機的狀態，並存到列印佇列(Print Queue)
                System.Printing.PrintQueueCollection pqs = ps.GetPrintQueues();
                //FullName 印表機的名稱，若FullName屬性是 "Print Connection"的形式，FullName反回UNC名稱
                //ShareName 印表機的分享名稱
                //Name is set for local printers to their FullName。
                //NumberOfJobs  此列印佇列裏的工作數量
                foreach (System.Printing.PrintQueue pq in pqs)
                {
                    // The comparison is exact and case-sensitive; if several queues matched, the
                    // last one would win.
                    if (pq.FullName.Equals(printer_name))
                    {
                        count = pq.NumberOfJobs;
                    }
                }

                pqs.Dispose();
                ps.Dispose();
            }
            catch (Exception)
            {
                // Errors from the print server are swallowed so the caller always gets a
                // non-negative count.
                count = 0;
            }
            //反回打印機的工作數量
            return count;
        }


        //******  Open Font Text Printing  ***************

        #endregion

        #region "eCtextOutTextR(打印文字呑直接打印系統字型)(放大模式)"

        /// <summary>
        /// 指定印表機列印出放大文字描述語言
        /// </summary>
        /// <param name="HoriPos">列印文字的放置水平位置</param>
        /// <param name="VertPos">列印文字的放置垂直位置</param>
        /// <param name="TextHeight">列印文字的高度</param>
        /// <param name="FontName">Windows字型系統裏的字型名稱(如 "Arial" / "細明體" / "標楷體)</param>
        /// <param name="Data">欲列印出的文字描述</param>
        /// <param name="TextWidth">欲列印出的文字寬度</param>
        /// <param name="Weight">欲列印出的文字的線條粗細</param>
        /// <param name="Rotation">欲列印出的文字放置的角度</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool ecTextOutR(int HoriPos, int VertPos, int TextHeight, string FontName, string Data, int TextWidth, int Weight, int Rotation)
        {


            //設定方正的標示
            int Italic = 0;
            //設定沒有刪除線的標示
            int Strikeout = 0;
            //設定沒有下底線標示
            int Underlined = 0;
            //設定反色模式的標示
            int Invese = 1;



            //若欲印表機沒有開啟成功
            if (hPrinter == IntPtr.Zero)
            {
                return false;
            }
            else
            {
                // Like ecTextOut but also stretches the text horizontally to TextWidth per glyph,
                // sets a weight and rotates by 90, 180 or 270 degrees.
                try
                {
                    //設定字型檔 FontFamily (fontFamily1屬性不為空)
                    FontFamily fontFamily1 = new FontFamily(FontName);

                    //建立字型物件，ft 用來對應程式上的和Windows系統裏的字型
                    Font ft = new Font(fontFamily1, (TextHeight > TextWidth) ? TextWidth : TextHeight);
                    //設定Windows的LogFont
                    tagLOGFONT Logfont = new tagLOGFONT();
                    // The temporary Font is sized by the smaller of TextHeight and TextWidth; it
                    // serves only to fill Logfont before the rebuilt Font replaces it.
                    ft.ToLogFont(Logfont);

                    //設定好Windows LogFont的所有參數
                    Logfont.lfHeight = -1 * TextHeight;
                    // Weight changes the output only through FontFromLogFont's bold test (700 or
                    // more); lfWidth is not read back, so the horizontal size comes from fxSize
                    // below.
                    Logfont.lfWeight = Weight;
                    Logfont.lfWidth = TextWidth;
                    Logfont.lfPitchAndFamily = 0;
                    Logfont.lfCharSet = 1;
                    Logfont.lfClipPrecision = 0;
                    Logfont.lfItalic = (byte)Italic;
                    Logfont.lfOutPrecision = 0;
                    Logfont.lfQuality = 0;
                    Logfont.lfStrikeOut = (byte)Strikeout;
                    Logfont.lfUnderline = (byte)Underlined;

                    // Escapement and orientation are recorded in tenths of a degree, but
                    // FontFromLogFont ignores them; the actual rotation is done by
                    // GraphicsRotation on the second bitmap.
                    switch (Rotation)
                    {
                        case 90:
                            Logfont.lfEscapement = 900;
                            Logfont.lfOrientation = 900;
                            break;
                        case 180:
                            Logfont.lfEscapement = 1800;
                            Logfont.lfOrientation = 1800;
                            break;
                        case 270:
                            Logfont.lfEscapement = 2700;
                            Logfont.lfOrientation = 2700;
                            break;
                        default:
                            Logfont.lfEscapement = 0;
                            Logfont.lfOrientation = 0;
                            break;
                    }

                    ft.Dispose();
                    // Unknown Rotation values fall to the default case and the text is drawn
                    // upright.
                    ft = FontFromLogFont(Logfont);

                    fontFamily1.Dispose();
                    string firstString;
                    if (Data.Length != 0)
                        firstString = Data.Substring(0, 1);
                    else
                        firstString = "A";


                    int iWidth = TextRenderer.MeasureText(Data, ft).Width;
                    int iHeight = TextRenderer.MeasureText(Data, ft).Height;
                    int iOne_chr_Width = TextRenderer.MeasureText(firstString, ft).Width;
                    int iOne_chr_Height = TextRenderer.MeasureText(firstString, ft).Height;

                    // Scales both axes by the wanted size over the first glyph's measured size.
                    // Example: TextWidth 30, glyph width 25, string width 100 give fxSize 1.2 and
                    // iWidth 120.
                    float fxSize = (float)TextWidth / (float)iOne_chr_Width;
                    float fySize = (float)TextHeight / (float)iOne_chr_Height;

                    if (Italic == 1)
                        iWidth += iOne_chr_Width / 3;
                    // The italic allowance, when added, is scaled along with the rest of the
                    // width.
                    iWidth = (int)(iWidth * fxSize);
                    iHeight = (int)(iHeight * fySize);

                    int width;
                    int height;
                    // For a quarter turn the rotated bitmap swaps sides: text 120 wide and 40 high
                    // needs a target 40 wide and 120 high; 180 keeps the sides as they are.
                    switch (Rotation)
                    {
                        case 90:
                        case 270:
                            width = iHeight;
                            height = iWidth;
                            break;
                        default:
                            width = iWidth;
                            height = iHeight;
                            break;
                    }




                    // Text is always drawn upright at the unrotated size first; rotation happens
                    // only when it is copied into the second bitmap.
                    Bitmap bmpSource1 = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                    Graphics g = Graphics.FromImage(bmpSource1);
                    SolidBrush brush = new SolidBrush(Color.Black);
                    g.Clear(Color.White);


                    GraphicsPath gp = new GraphicsPath();
                    gp.AddString(Data, ft.FontFamily, (int)(ft.Style), ft.SizeInPoints, new System.Drawing.Point(0, 0), new StringFormat());

                    System.Drawing.RectangleF rectf = gp.GetBounds();
                    PointF[] destPara = { new PointF(0, 0), new PointF(iWidth, 0), new PointF(0, iHeight) };
                    Matrix matrix = new Matrix(rectf, destPara);

                    g.Transform = matrix;
                    g.FillPath(brush, gp);
                    g.Dispose();
                    //**************************
                    //設定點陣圖的列印寬與高
                    Bitmap bmpSource2 = new Bitmap(width, height, PixelFormat.Format24bppRgb);
                    Graphics g1 = Graphics.FromImage(bmpSource2);
                    // GraphicsRotation receives the unrotated size so it can place the upright
                    // image inside the swapped target before DrawImage copies it.
                    ImageAccess.GraphicsRotation(g1, Rotation, iWidth, iHeight);
                    g1.DrawImage(bmpSource1, 0, 0);
                    Bitmap bmpSource = ImageAccess.AnyBitmapTo1Bits(bmpSource2);
                    // As in ecTextOut, Invese 1 sends the image with every bit flipped.
                    bool Output = SendBitmapToPrinter(HoriPos, VertPos, bmpSource, Invese);
                    matrix.Dispose();
                    gp.Dispose();
                    ft.Dispose();
                    brush.Dispose();
                    g1.Dispose();
                    bmpSource1.Dispose();
                    bmpSource2.Dispose();
                    bmpSource.Dispose();
                    return Output;

                }
                catch (Exception)
                {

                    return false;
                }
            }
        }
        #endregion

        #region "eCtextDownload(打印文字呑直接打印系統字型)(放大模式(下載))"
        /// <summary>
        /// 指定印表機列印出放大且下載字型的文字描述語言
        /// </summary>
        /// <param name="Height">列印文字的高度</param>
        /// <param name="FontName">Windows字型系統裏的字型名稱(如 "Arial" / "細明體" / "標楷體)</param>
        /// <param name="Data">欲列印出的文字描述</param>
        /// <param name="Width">欲列印出的文字寬度</param>
        /// <param name="Weight">欲列印出的文字的線條粗細</param>
        /// <param name="Rotation">欲列印出的文字放置的角度</param>
        /// <param name="ID_Name">欲下載的字串代號(最多8個字母命名)</param>
        /// <returns>true-成功／false-失敗</returns>

        public bool ecTextDownload(int Height, string FontName, string Data, int Width, int Weight, int Rotation, string ID_Name)
        {
            // Renders text the same way as ecTextOutR but downloads the image into printer memory
            // under a name instead of printing it at a position.
            bool output;

            //設定方正的標示
            int Italic = 0;
            //設定沒有刪除線的標示
            int Strikeout = 0;
            //設定不是下底線標示
            int Underlined = 0;

            //若欲印表機沒有開成功
            if (hPrinter == IntPtr.Zero)
            {
                return false;
            }
            else
            {
                try
                {
                    //設定字型檔 FontFamily (fontFamily1屬性不為空)
                    FontFamily fontFamily1 = new FontFamily(FontName);

                    //建立字型物件，ft 用來對應程式上的和Windows系統裏的字型
                    Font ft = new Font(fontFamily1, (Height > Width) ? Width : Height);
                    //設定Windows的LogFont

                    tagLOGFONT Logfont = new tagLOGFONT();

                    ft.ToLogFont(Logfont);


                    Logfont.lfHeight = -1 * Height;
                    Logfont.lfWeight = Weight;
                    Logfont.lfWidth = Width;
                    Logfont.lfPitchAndFamily = 0;
                    Logfont.lfCharSet = 1;
                    Logfont.lfClipPrecision = 0;
                    Logfont.lfItalic = (byte)Italic;
                    Logfont.lfOutPrecision = 0;
                    Logfont.lfQuality = 0;
                    Logfont.lfStrikeOut = (byte)Strikeout;
                    Logfont.lfUnderline = (byte)Underlined;

                    switch (Rotation)
                    {
                        case 90:
                            Logfont.lfEscapement = 900;
                            Logfont.lfOrientation = 900;
                            break;
                        case 180:
                            Logfont.lfEscapement = 1800;
                            Logfont.lfOrientation = 1800;
                            break;
                        case 270:
                            Logfont.lfEscapement = 2700;
                            Logfont.lfOrientation = 2700;
                            break;
                        default:
                            Logfont.lfEscapement = 0;
                            Logfont.lfOrientation = 0;
                            break;
                    }

                    ft.Dispose();
                    fontFamily1.Dispose();
                    // The rebuilt Font uses pixel units, so ft.Size in AddString below is that
                    // pixel height; the matrix still rescales the path to the bitmap afterwards.
                    ft = FontFromLogFont(Logfont);

                    string firstString;
                    if (Data.Length != 0)
                        firstString = Data.Substring(0, 1);
                    else
                        firstString = "A";

                    int iWidth = TextRenderer.MeasureText(Data, ft).Width;
                    int iHeight = TextRenderer.MeasureText(Data, ft).Height;
                    int iOne_chr_Width = TextRenderer.MeasureText(firstString, ft).Width;
                    int iOne_chr_Height = TextRenderer.MeasureText(firstString, ft).Height;

                    float fxSize = (float)Width / (float)iOne_chr_Width;
                    float fySize = (float)Height / (float)iOne_chr_Height;

                    if (Italic == 1)
                        iWidth += iOne_chr_Width / 3;
                    iWidth = (int)(iWidth * fxSize);
                    iHeight = (int)(iHeight * fySize);

                    int width;
                    int height;
                    switch (Rotation)
                    {
                        case 90:
                        case 270:
                            width = iHeight;
                            height = iWidth;
                            break;
                        default:
                            width = iWidth;
                            height = iHeight;
                            break;
                    }

                    Bitmap bmpSource1 = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                    Graphics g = Graphics.FromImage(bmpSource1);
                    SolidBrush brush = new SolidBrush(Color.Black);
                    g.Clear(Color.White);

                    GraphicsPath gp = new GraphicsPath();
                    // Uses Size rather than SizeInPoints; since the matrix stretches the path to
                    // its bounds, the printed size is unchanged by this choice.
                    gp.AddString(Data, ft.FontFamily, (int)(ft.Style), ft.Size, new System.Drawing.Point(0, 0), new StringFormat());
                    System.Drawing.RectangleF rectf = gp.GetBounds();
                    PointF[] destPara = { new PointF(0, 0), new PointF(iWidth, 0), new PointF(0, iHeight) };
                    Matrix matrix = new Matrix(rectf, destPara);

                    g.Transform = matrix;
                    g.FillPath(brush, gp);
                    g.Dispose();
                    //**************************
                    //設定點陣圖的列印寬與高
                    Bitmap bmpSource2 = new Bitmap(width, height, PixelFormat.Format24bppRgb);
                    Graphics g1 = Graphics.FromImage(bmpSource2);
                    ImageAccess.GraphicsRotation(g1, Rotation, iWidth, iHeight);
                    g1.DrawImage(bmpSource1, 0, 0);
                    Bitmap bmpSource = ImageAccess.AnyBitmapTo1Bits(bmpSource2);


                    // The 24-bit rotated bitmap is what gets downloaded; the Bitmap overload of
                    // loadimage does its own 1-bit conversion and sends it as BMP to internal
                    // memory.
                    if (ID_Name == "")
                    {
                        // An empty ID_Name produces "FA" plus the counter, e.g. "FA0" then "FA1";
                        // the counter advances even when the download fails.
                        output = loadimage(bmpSource2, "FA" + downloadFontcount, "BMP", 0, 0);
                        downloadFontcount++;
                    }
                    else
                        output = loadimage(bmpSource2, ID_Name, "BMP", 0, 0);

                    matrix.Dispose();
                    gp.Dispose();
                    ft.Dispose();
                    brush.Dispose();
                    g1.Dispose();
                    bmpSource1.Dispose();
                    bmpSource2.Dispose();
                    bmpSource.Dispose();

                    //****************************
                    return output;
                }
                catch (Exception)
                {

                    return false;
                }

            }


        }

        #endregion

        #region "putimage(印表機直接輸出檔案 BMP/PCX/PNG 支援多色背景階至印表機)"

        /// <summary>
        /// 輸出檔案至印表機
        /// </summary>
        /// <param name="HoriPos">檔案放置的水平位置</param>
        /// <param name="VertPos">檔案放置的垂直位置</param>
        /// <param name="FileName">欲下載的圖片(多色背景階)檔名(可用副檔名如"BMP"/"PCX"/"PNG"等)</param>
        /// <param name="Degree">指定角度</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool putimage(int HoriPos, int VertPos, string FileName, int Degree)
        {

            // Loads an image file, rotates it by 90, 180 or 270 degrees if asked, reduces it to 1
            // bit and prints it at the given position; any other Degree leaves it unrotated.
            try
            {
                //假如欲印表機的檔案沒有找到
                if (File.Exists(FileName) == false)
                {
                    return false;
                }
                //設定是否有開啟 PXC檔案的標示
                bool isPCX = false;
                // GetExtension returns the dot, so "logo.pcx" gives ".PCX" and IndexOf finds "PCX"
                // at 1; a name without an extension gives "" and -1, so it is read as a non-PCX
                // image.
                if (Path.GetExtension(FileName).ToUpper().IndexOf("PCX") > 0)
                {
                    isPCX = true;
                }

                // The PictureBox serves only as a holder for the converted 1-bit image until it is
                // sent.
                PictureBox pictureBox1 = new PictureBox();


                if (hPrinter == IntPtr.Zero)
                {
                    return false;
                }


                Bitmap bmpSource;
                if (isPCX)
                {
                    // PCX files go through their own reader; every other format uses the general
                    // image loader.
                    bmpSource = ImageAccess.OpenPCXFileToBitmap(FileName, 3, false);
                }
                else
                    bmpSource = ImageAccess.OpenImageFile(FileName, 3, false);


                switch (Degree)
                {
                    case 90:
                        bmpSource.RotateFlip(RotateFlipType.Rotate90FlipNone);
                        break;
                    case 180:
                        bmpSource.RotateFlip(RotateFlipType.Rotate180FlipNone);
                        break;
                    case 270:
                        bmpSource.RotateFlip(RotateFlipType.Rotate270FlipNone);
                        break;
                }
                // SendBitmapToPrinter accepts only 1-bit indexed images, so this conversion is
                // required before sending.
                pictureBox1.Image = ImageAccess.AnyBitmapTo1Bits(bmpSource);

                // Sent with Invese 1, so every bit is flipped before it reaches the printer.
                bool output = SendBitmapToPrinter(HoriPos, VertPos, (Bitmap)pictureBox1.Image, 1);
                bmpSource.Dispose();
                pictureBox1.Dispose();
                return output;
            }
            catch (Exception)
            {

                return false;
            }


        }
        #endregion

        #region "loadimage(直接下載檔案 BMP/PCX/PNG 支援多色背景階至印表機)"

        /// <summary>
        /// 載入指定的圖片檔至印表機記憶體。
        /// </summary>
        /// <param name="FileName">欲下載的圖片(多色背景階)檔名(可用副檔名如"BMP"/"PCX"/"PNG"等)</param>
        /// <param name="Degree">檔案圖片顯示時的角度(0,90,180,270)</param>
        /// <param name="ID_Name">欲下載的字串代號(最多8個字母命名)</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool downloadimage(string FileName, int Degree, string ID_Name)
        {
            // Always stores in flash memory (position 1), with Degree passed on; for an unrotated
            // monochrome PCX loadimage sends the file bytes as they are.
            if (hPrinter == IntPtr.Zero)
            {
                return false;
            }
            else
            {
                //mempos 0: Internal Memory (intloadimage) / 1:Flash Memory (extloadimage )
                return loadimage(FileName, ID_Name, "BMP", 1, Degree);
            }
        }
        #endregion

        #region "eCtextOutFine(打印文字呑直接打印系統字型)(精確控制顯示模式)"

        /// <summary>
        /// 指定印表機列印出精確控制的文字描述語言
        /// </summary>
        /// <param name="HoriPos">列印文字的放置水平位置</param>
        /// <param name="VertPos">列印文字的放置垂直位置</param>
        /// <param name="TextHeight">列印文字的高度</param>
        /// <param name="FontName">Windows字型系統裏的字型名稱(如 "Arial" / "細明體" / "標楷體)</param>
        /// <param name="Data">欲列印出的文字描述</param>
        /// <param name="Width">欲列印出的文字寬度(像素)</param>
        /// <param name="Weight">欲列印出的文字的線條粗細</param>
        /// <param name="Rotation">欲列印出的文字放置的角度(0,90,180,270)</param>
        /// <param name="Italic">欲控制文字輸出的是否斜體(printer_typeface_italic)(0=正常,1=斜體)</param>
        /// <param name="Underlined">欲控制文字輸出的是否下底線(printer_typeface_underlined)(0=無下底線,1=有下底線)</param>
        /// <param name="Strikeout">欲控制文字輸出的是否刪除線(printer_typeface_strikeout)(0=無刪除線,1=有刪除線)</param>
        /// <param name="Invese">欲控制文字輸出時是否反向列印(0=正常,1=反向)</param>
        /// <returns>true-成功／false-失敗</returns>
        public bool ecTextOutFine(int HoriPos, int VertPos, int TextHeight, string FontName, string Data, int Width, int Weight, int Rotation, int Italic, int Underlined, int Strikeout, int Invese)
        {


            // The fullest text variant: every style flag and the inversion choice come from the
            // caller, but the width scale still comes from fxSize, and escapement is set to 0
            // because rotation is applied later to the bitmap.
            if (hPrinter == IntPtr.Zero)
            {
                return false;
            }

            try
            {
                bool output;
                //設定字型檔 FontFamily (fontFamily1屬性不為空)
                FontFamily fontFamily1 = new FontFamily(FontName);

                //宣告一個 "Font"類別的實體，用來對應程式上的和Windows系統裏的字型
                Font ft = new Font(fontFamily1, (TextHeight > Width) ? Width : TextHeight);


                //設定Windows的LogFont
                tagLOGFONT Logfont = new tagLOGFONT();

                ft.ToLogFont(Logfont);
                //設定好Windows LogFont的所有參數

                Logfont.lfHeight = -1 * TextHeight;
                Logfont.lfWeight = Weight;
                // lfWidth 0 lets the font keep its natural width; the wanted Width is applied by
                // scaling the bitmap, not by the font.
                Logfont.lfWidth = 0;
                Logfont.lfPitchAndFamily = 0;
                Logfont.lfCharSet = 1;
                Logfont.lfClipPrecision = 0;
                Logfont.lfItalic = (byte)Italic;
                Logfont.lfOutPrecision = 0;
                Logfont.lfQuality = 0;
                Logfont.lfStrikeOut = (byte)Strikeout;
                Logfont.lfUnderline = (byte)Underlined;
                // Escapement and orientation stay 0 for every Rotation; the rotation is applied
                // when the rendered bitmap is copied.
                Logfont.lfEscapement = 0;
                Logfont.lfOrientation = 0;
                ft.Dispose();
                fontFamily1.Dispose();
                ft = FontFromLogFont(Logfont);
                //*********列印程式開始


                string firstString;
                if (Data.Length != 0)
                    firstString = Data.Substring(0, 1);
                else
                    firstString = "A";

                int iWidth = TextRenderer.MeasureText(Data, ft).Width;
                int iHeight = TextRenderer.MeasureText(Data, ft).Height;
                int iOne_chr_Width = TextRenderer.MeasureText(firstString, ft).Width;
                int iOne_chr_Height = TextRenderer.MeasureText(firstString, ft).Height;

                // Example: Width 24 with a first glyph 20 wide gives fxSize 1.2, so a 200-pixel
                // string becomes 240 pixels.
                float fxSize = (float)Width / (float)iOne_chr_Width;
                float fySize = (float)TextHeight / (float)iOne_chr_Height;

                // An italic slant leans past the measured box, so a third of one glyph width is
                // added before scaling to keep the last letter inside the bitmap.
                if (Italic == 1)
                    iWidth += iOne_chr_Width / 3;
                iWidth = (int)(iWidth * fxSize);
                iHeight = (int)(iHeight * fySize);

                int width;
                int height;
                // Quarter turns swap the target's sides; every other value, including 180, keeps
                // them.
                switch (Rotation)
                {
                    case 90:
                    case 270:
                        width = iHeight;
                        height = iWidth;
                        break;
                    default:
                        width = iWidth;
                        height = iHeight;
                        break;
                }




                //設定圖面的尺寸和類別
                Bitmap bmpSource1 = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                //宣告一個 Graphics 類別的實體，使它能夠在設定的的圖面區域呑用來畫圖
                Graphics g = Graphics.FromImage(bmpSource1);
                //設定畫筆畫出來的顯示顏色
                SolidBrush brush = new SolidBrush(Color.Black);
                //設定圖面的背景顏色
                g.Clear(Color.White);

                //將文字加到路徑的最後一個線段上
                GraphicsPath gp = new GraphicsPath();

                gp.AddString(Data, ft.FontFamily, (int)(ft.Style), ft.SizeInPoints, new System.Drawing.Point(0, 0), new StringFormat());

                ///*
                ///*RectangleF 表示這 GraphicsPath 邊界的矩形。
                ///*用另外一種方式來表示文字輸出區塊的邊框尺寸，能夠和下列設定圖面尺寸用的 PointF類別有對應的值。
                ///*
                System.Drawing.RectangleF rectf = gp.GetBounds();

                PointF[] destPara = { new PointF(0, 0), new PointF(iWidth, 0), new PointF(0, iHeight) };
                /*
                 * 宣告一個 Matrix類別的實體(matrix)，來對應程式上的圖面輸出點與圖面的空間位置(x,y),因此可以實現座標轉換(scale=縮放,rotation=旋轉,translate=平移等三種方式)
                 */
                //將矩形轉換為平行四邊行，設定圖面尺寸
                Matrix matrix = new Matrix(rectf, destPara);

                //將輸出文字的類別(graphical,GraphicsPath)透過座標轉換得到變形
                g.Transform = matrix;
                //將字型輸出到指定的座標轉換用 martix裏 
                g.FillPath(brush, gp);
                g.Dispose();
                //**************************
                //設定點陣圖的列印寬與高
                Bitmap bmpSource2 = new Bitmap(width, height, PixelFormat.Format24bppRgb);
                Graphics g1 = Graphics.FromImage(bmpSource2);
                ImageAccess.GraphicsRotation(g1, Rotation, iWidth, iHeight);
                g1.DrawImage(bmpSource1, 0, 0);
                //將圖面轉成 1個位元格式
                Bitmap bmpSource = ImageAccess.AnyBitmapTo1Bits(bmpSource2);
                //設定點陣圖傳送到打印機
                output = SendBitmapToPrinter(HoriPos, VertPos, bmpSource, Invese);

                matrix.Dispose();
                gp.Dispose();
                ft.Dispose();
                brush.Dispose();
                g1.Dispose();
                bmpSource1.Dispose();
                bmpSource2.Dispose();
                bmpSource.Dispose();
                return output;

            }
            catch (Exception)
            {

                return false;
            }

        }
        #endregion
        //***** Load all kind of bitmap FIle (.LAB/.PCX/.BMP etc ) ,and convert to 1bit-Binary map, then send to Printer ***

        #region "LoadImage(多種圖檔下載全世界)"

        /// <summary>
        /// 載入指定的圖片檔至印表機主記憶體或快閃記憶體。
        /// </summary>
        /// <param name="FileName">欲下載的圖片(多色背景階)檔名(可用副檔名如"BMP"/"PCX"/"PNG"等)</param>
        /// <param name="ID_Name">欲下載的字串代號(最多8個字母命名)</param>
        /// <param name="Image_Type">欲下載的圖片格式類型("IGP","BMP",IMG")都是指定成"BMP"</param>
        /// <param name="mempos">designation of the printer's 0: Internal Memory / 1 :Flash memory</param>
        /// <param name="Degree">檔案圖片顯示時的角度(0,90,180,270)</param>
        /// <returns>true-成功／false-失敗</returns>
        private bool loadimage(string FileName, string ID_Name, string Image_Type, int mempos, int Degree)
        {
            // Stores an image file in printer memory under a name: an unrotated monochrome PCX is
            // sent byte for byte, anything else is converted to a 1-bit BMP first.
            try
            {
                // A missing file returns false before the printer is touched.
                if (File.Exists(FileName) == false)
                {
                    return false;
                }

                string strCommand;
                string FileID;
                bool bSent;
                FileInfo fileInfo = new FileInfo(FileName);
                //設定是否有開啟 PXC檔案的標示
                bool isMonochrome = false;
                bool ispcx = false;
                // isMonochrome can only become true for a PCX, so every BMP, PNG or other file
                // takes the conversion path.
                if (Path.GetExtension(FileName).ToUpper().IndexOf("PCX") > 0)
                {
                    isMonochrome = ImageAccess.PCXFileIsMonochrome(FileName);
                    ispcx = true;
                }


                // Raw sending is used only when no rotation is needed, since rotation requires
                // decoding the image.
                if ((Degree == 0) && isMonochrome)
                {
                    //如果不是以灰階輸出

                    FileStream fs = new FileStream(FileName, System.IO.FileMode.Open);
                    // The whole file is read into one array, so the size sent in the command
                    // matches the bytes that follow.
                    int numBytes = (int)fs.Length;
                    byte[] br = new byte[numBytes];
                    fs.Read(br, 0, numBytes);


                    // With no ID_Name the file name up to its first dot becomes the ID:
                    // "logo.v2.pcx" gives "logo".
                    if (ID_Name == "")
                    {
                        FileID = fileInfo.Name;
                        FileID = FileID.Substring(0, FileID.IndexOf("."));
                    }
                    else
                        FileID = ID_Name;


                    //storeimage將圖片永久留存化[指定內部主記憶]
                    if (mempos == 0)
                        strCommand = string.Format("~IP,{0},{1}\n", FileID, numBytes);
                    else
                        strCommand = string.Format("~EP,{0},{1}\n", FileID, numBytes);
                    // The single & evaluates both sends even if the command fails, and the result
                    // is true only when both succeed; the byte count in ~IP or ~EP equals the
                    // array length.
                    bSent = SendStringToPrinter(strCommand) & SendByteArrayStreamToPrinter(br);
                    fs.Dispose();

                }
                else
                {
                    PictureBox pictureBox1 = new PictureBox();
                    Bitmap bmp;

                    //使記憶體歸類所需的流類別
                    MemoryStream memorystream = new System.IO.MemoryStream();
                    // Converted images are reopened here, then rotated by Degree before being
                    // reduced to 1 bit.
                    if (ispcx)
                        bmp = ImageAccess.OpenPCXFileToBitmap(FileName, 0, true);
                    else
                        bmp = ImageAccess.OpenImageFile(FileName, 0, true);

                    switch (Degree)
                    {
                        case 90:
                            bmp.RotateFlip(RotateFlipType.Rotate90FlipNone);
                            break;
                        case 180:
                            bmp.RotateFlip(RotateFlipType.Rotate180FlipNone);
                            break;
                        case 270:
                            bmp.RotateFlip(RotateFlipType.Rotate270FlipNone);
                            break;
                    }
                    // Saved as BMP into the memory stream, whose full length then becomes the byte
                    // count in the ~IB or ~EB command.
                    pictureBox1.Image = ImageAccess.AnyBitmapTo1Bits(bmp);
                    //儲存於大量預儲存的記憶體流類別之中(memorystream)
                    pictureBox1.Image.Save(memorystream, ImageFormat.Bmp);

                    //若id是空字串
                    if (ID_Name == "")
                    {
                        FileID = fileInfo.Name;
                        FileID = FileID.Substring(0, FileID.IndexOf("."));
                    }
                    else
                        FileID = ID_Name;


                    //storeimage將圖片永久留存化[指定<外部>主記憶體]
                    if (mempos == 0)
                        strCommand = string.Format("~IB,{0},{1}\n", FileID, memorystream.Length);
                    else
                        strCommand = string.Format("~EB,{0},{1}\n", FileID, memorystream.Length);
                    // The command with the stream length goes first, then the stream bytes;
                    // SendMemoryStreamToPrinter copies the whole stream whatever its position.
                    bSent = SendStringToPrinter(strCommand) & SendMemoryStreamToPrinter(memorystream);
                    memorystream.Dispose();

                    bmp.Dispose();
                    pictureBox1.Dispose();
                }
                return bSent;
            }
            catch (Exception)
            {

                return false;
            }
        }
        #endregion

        /// <summary>
        /// Downloads an in-memory bitmap: copies it, rotates the copy by Degree, reduces it to 1
        /// bit, saves it as BMP and sends a store command followed by the BMP bytes.
        /// </summary>
        private bool loadimage(Bitmap bmpSource, string ID_Name, string Image_Type, int mempos, int Degree)
        {
            try
            {
                PictureBox pictureBox1 = new PictureBox();
                Bitmap bmp;

                //使記憶體歸類所需的流類別
                MemoryStream memorystream = new System.IO.MemoryStream();

                //設定點陣圖的列印寬與高
                bmp = new Bitmap(bmpSource);
                // The copy is made with new Bitmap and then drawn over, so rotating the copy never
                // alters the caller's bitmap.
                Graphics g1 = Graphics.FromImage(bmp);
                g1.DrawImage(bmpSource, 0, 0);

                switch (Degree)
                {
                    case 90:
                        bmp.RotateFlip(RotateFlipType.Rotate90FlipNone);
                        break;
                    case 180:
                        bmp.RotateFlip(RotateFlipType.Rotate180FlipNone);
                        break;
                    case 270:
                        bmp.RotateFlip(RotateFlipType.Rotate270FlipNone);
                        break;
                }
                //将图像转成一个位的格式的图像
                pictureBox1.Image = ImageAccess.AnyBitmapTo1Bits(bmp);
                //储存于大量预储存的内存流类别之中(memorystream)
                pictureBox1.Image.Save(memorystream, ImageFormat.Bmp);

                string strCommand;
                string FileID;
                //若id是空字串
                if (ID_Name == "")
                {
                    // An empty ID_Name falls back to "No_Name", so repeated unnamed downloads here
                    // all use that one name.
                    FileID = "No_Name";
                }
                else
                    FileID = ID_Name;


                // storeimage将图片永久留存化[指定<外部>主记忆体]
                if (mempos == 0)
                    strCommand = string.Format("~IB,{0},{1}\n", FileID, memorystream.Length);
                else
                    strCommand = string.Format("~EB,{0},{1}\n", FileID, memorystream.Length);
                // As in the file overload, both sends always run and the result is true only if
                // both succeed.
                bool bSent = SendStringToPrinter(strCommand) & SendMemoryStreamToPrinter(memorystream);
                g1.Dispose();
                memorystream.Dispose();
                bmp.Dispose();
                pictureBox1.Dispose();
                return bSent;
            }
            catch (Exception)
            {

                return false;
            }
        }

        /// <summary>
        /// 透過Win32 API程式來和印表機作資料及指令溝通。
        /// </summary>

        /// <param name="szPrinterName">欲寫到印表機的名稱</param>
        /// <param name="pBytes">要寫到印表機的記憶體指標(pointer)</param>
        /// <param name="dwCount">要寫到印表機的資料量(以Byte為單位)</param>
        /// <returns>true-成功 / false-失敗</returns>

        private bool SendBytesToPrinter(string szPrinterName, IntPtr pBytes, Int32 dwCount)
        {
            // A one-shot send, separate from the port and job the instance holds: it opens its own
            // handle by name, starts its own document and page, writes, then ends and closes
            // everything.
            try
            {
                Int32 dwError = 0, dwWritten = 0;
                // This local handle hides the field, so the instance's open port and current job
                // are untouched.
                IntPtr hPrinter = new IntPtr(0);
                DOCINFOA di = new DOCINFOA();
                bool bSuccess = false; // Assume failure unless you specifically succeed.

                di.pDocName = "My C#.NET RAW Document";
                di.pDataType = "RAW";

                // Open the printer.
                if (OpenPrinter(szPrinterName.Normalize(), out hPrinter, IntPtr.Zero))
                {
                    // Start a document.
                    if (StartDocPrinter(hPrinter, 1, di))
                    {
                        // Start a page.
                        if (StartPagePrinter(hPrinter))
                        {
                            // Write your bytes.
                            bSuccess = WritePrinter(hPrinter, pBytes, dwCount, out dwWritten);
                            // Page and document are ended whenever they were started, even if the
                            // write failed, so the spooler job is always closed.
                            EndPagePrinter(hPrinter);
                        }
                        EndDocPrinter(hPrinter);
                    }
                    ClosePrinter(hPrinter);
                }
                // If you did not succeed, GetLastError may give more information
                // about why not.
                if (bSuccess == false)
                {
                    dwError = Marshal.GetLastWin32Error();
                }
                return bSuccess;
            }
            catch (Exception)
            {

                return false;
            }

        }

        /// <summary>
        /// 傳送檔案到印表機。
        /// </summary>
        /// <param name="szPrinterName">印表機的名字</param>
        /// <param name="szFileName">檔案名稱</param>
        /// <returns>true-成功／false-失敗</returns>

        private bool SendFileToPrinter(string szPrinterName, string szFileName)
        {

            // Reads the whole file into memory and sends it as a single one-shot RAW document to
            // the named printer; a missing file throws inside the try and returns false.
            try
            {

                // Open the file.
                FileStream fs = new FileStream(szFileName, System.IO.FileMode.Open);
                // Create a BinaryReader on the file.
                BinaryReader br = new BinaryReader(fs);
                Byte[] bytes = new Byte[fs.Length];
                bool bSuccess = false;
                // Unmanaged pointer.
                IntPtr pUnmanagedBytes = new IntPtr(0);
                // Convert.ToInt32 throws for files over int.MaxValue bytes, which the catch turns
                // into false.
                int nLength = Convert.ToInt32(fs.Length);
                // Read contents of the file into the array.
                bytes = br.ReadBytes(nLength);
                // Allocate some unmanaged memory for those bytes.
                pUnmanagedBytes = Marshal.AllocCoTaskMem(nLength);
                // Copy the managed byte array into the unmanaged array.
                Marshal.Copy(bytes, 0, pUnmanagedBytes, nLength);
                // Send the unmanaged bytes to the printer.
                bSuccess = SendBytesToPrinter(szPrinterName, pUnmanagedBytes, nLength);
                // Free the unmanaged memory that you allocated earlier.
                Marshal.FreeCoTaskMem(pUnmanagedBytes);
                fs.Dispose();
                return bSuccess;
            }
            catch (Exception)
            {
                return false;
            }


        }

        /// <summary>
        /// 傳送字串到印表機。
        /// 
        /// </summary>
        /// <param name="szPrinterName">印表機的名字</param>
        /// <param name="szString">字串資料</param>
        /// <returns>true-成功／false-失敗</returns>

        private bool SendStringToPrinter(string szPrinterName, string szString)
        {
            // Copies the string as ANSI and sends it as a one-shot document to the named printer,
            // independent of the instance handle.
            IntPtr pBytes;
            Int32 dwCount;
            // How many characters are in the string?
            dwCount = szString.Length;
            // Assume that the printer is expecting ANSI text, and then convert
            // the string to ANSI text.

            pBytes = Marshal.StringToCoTaskMemAnsi(szString);
            // Send the converted ANSI string to the printer.
            SendBytesToPrinter(szPrinterName, pBytes, dwCount);
            // The unmanaged copy is freed only after the one-shot send has ended its document and
            // closed its handle.
            Marshal.FreeCoTaskMem(pBytes);
            return true;
        }
    }
}
