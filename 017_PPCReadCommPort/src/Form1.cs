/*
 * Opens a serial port by name through the Windows CE core library, sets its line settings, and
 * reads from it in a polling loop, reporting every outcome in label1. The native handle is kept in
 * handleSerialPort, where -1 means no port is held. Read Data and Configure Baud check that value
 * first, while Open Port, Close Port and closing the form all release the handle through
 * CloseComm. The read loop runs on the UI thread and pumps messages on each pass, so Close Port or
 * closing the form can end it by clearing bCycle.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;


namespace PPCReadCommPort
{
    public class Form1 : System.Windows.Forms.Form
    {
        #region API SERIAL COMM REF DECLARATIONS
        public class OVERLAPPED
        {
            public int Internal = 0;
            public int InternalHigh = 0;
            public int Offset = 0;
            public int OffsetHigh = 0;
            public int hEvent = 0;
        }

        public struct DCB
        {
            public int DCBlength;
            public int BaudRate;
            // The flags are bits of one word, as the driver reads them (see btnConfigure_Click).
            public int fBits;
            public short wReserved;
            public short XonLim;
            public short XoffLim;
            public byte ByteSize;
            public byte Parity;
            public byte StopBits;
            // One-byte characters.
            public byte XonChar;
            public byte XoffChar;
            public byte ErrorChar;
            public byte EofChar;
            public byte EvtChar;
            public short wReserved1;

        }

        [DllImport("coredll.dll")]
        static extern int SetCommState(int hCommDev, ref DCB lpDCB);

        [DllImport("coredll.dll")]
        static extern int GetCommState(int hCommDev, ref DCB lpDCB);

        [DllImport("coredll.dll")]
        static extern int ReadFile(int hFile, Byte[] Buffer,
           int nNumberOfBytesToRead, ref int lpNumberOfBytesRead, IntPtr x);


        [DllImport("coredll.dll")]
        static extern int CreateFile(String lpFileName, int dwDesiredAccess,
            int dwShareMode, int lpSecurityAttributes, int dwCreationDisposition,
            int dwFlagsAndAttributes, int hTemplateFile);

        [DllImport("coredll.dll")]
        static extern int CloseHandle(int hObject);

        #endregion

        #region DESIGNER CREATED FORM ELEMENTS

        private System.Windows.Forms.Button btnOpenFile;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.Button btnCloseFile;
        private System.Windows.Forms.Button btnConfigure;
        private System.Windows.Forms.TextBox textBox2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.Button btnReadFile;

        #endregion


        #region MAIN, ETC.

        static void Main()
        {
            System.Windows.Forms.Application.Run(new Form1());
        }

        public Form1()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.btnOpenFile = new System.Windows.Forms.Button();
            this.btnReadFile = new System.Windows.Forms.Button();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.btnCloseFile = new System.Windows.Forms.Button();
            this.btnConfigure = new System.Windows.Forms.Button();
            this.textBox2 = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            // 
            // btnOpenFile
            // 
            this.btnOpenFile.Location = new System.Drawing.Point(77, 36);
            this.btnOpenFile.Text = "Open Port";
            this.btnOpenFile.Click += new System.EventHandler(this.btnOpenFile_Click);
            // 
            // btnReadFile
            // 
            this.btnReadFile.Location = new System.Drawing.Point(78, 153);
            this.btnReadFile.Text = "Read Data";
            this.btnReadFile.Click += new System.EventHandler(this.btnReadFile_Click);
            // 
            // textBox1
            // 
            this.textBox1.Location = new System.Drawing.Point(86, 10);
            this.textBox1.Size = new System.Drawing.Size(57, 20);
            this.textBox1.Text = "";
            // 
            // btnCloseFile
            // 
            this.btnCloseFile.Location = new System.Drawing.Point(77, 64);
            this.btnCloseFile.Text = "Close Port";
            this.btnCloseFile.Click += new System.EventHandler(this.btnCloseFile_Click);
            // 
            // btnConfigure
            // 
            this.btnConfigure.Location = new System.Drawing.Point(68, 118);
            this.btnConfigure.Size = new System.Drawing.Size(98, 23);
            this.btnConfigure.Text = "Configure Baud";
            this.btnConfigure.Click += new System.EventHandler(this.btnConfigure_Click);
            // 
            // textBox2
            // 
            this.textBox2.Location = new System.Drawing.Point(95, 89);
            this.textBox2.Size = new System.Drawing.Size(38, 20);
            this.textBox2.Text = "";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(6, 178);
            this.label1.Size = new System.Drawing.Size(230, 44);
            // 
            // Form1
            // 
            this.ClientSize = new System.Drawing.Size(240, 240);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.btnConfigure);
            this.Controls.Add(this.btnCloseFile);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.btnReadFile);
            this.Controls.Add(this.btnOpenFile);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Menu = this.mainMenu1;
            this.MinimizeBox = false;
            this.Text = "Form1";
            Load += new System.EventHandler(this.Form1_Load);
            Closed += new System.EventHandler(this.Form1_Closed);


        }
        #endregion Main, ETC

        #region EXISTING CODE (pretty much)

        /// <summary>
        /// Native handle of the open port, or -1 when none is held; only CloseComm sets it back to
        /// -1, and only after CloseHandle succeeds.
        /// </summary>
        private int handleSerialPort = -1;
        /// <summary>
        /// Keeps the read loop running; Read Data sets it and CloseComm clears it.
        /// </summary>
        private bool bCycle = false;
        private string port = "COM5:";
        /// <summary>
        /// Shown on load and used by Configure Baud as the fallback when the text box does not
        /// parse; nothing assigns it later, so the fallback stays 4800.
        /// </summary>
        private int Baudrate = 4800;


        private void Form1_Load(object sender, System.EventArgs e)
        {
            // Seeds both text boxes with the defaults, so the user can press Open Port at once to
            // open COM5: at 4800.
            textBox1.Text = port;
            textBox2.Text = System.Convert.ToString(Baudrate);
        }


        private void btnOpenFile_Click(object sender, EventArgs e)
        {
            // The port name is read again on every open, and any handle still held is released
            // first, so repeated clicks never keep two handles.
            port = textBox1.Text;
            CloseComm(ref handleSerialPort, port);

            handleSerialPort = CreateFile(port,
                unchecked((int)0xC0000000) | unchecked((int)0x80000000),
                0,		// comm devices must be opened w/exclusive-access 
                0,		// default security attributes 
                3,		// comm devices must use OPEN_EXISTING 
                0,		// not overlapped I/O 
                0);
            // A return below 1 counts as failure, but the field still keeps that value; if it is
            // -1, the other buttons then report the port as not open.
            if (handleSerialPort < 1)
                label1.Text = "Error: Unable to open port: " + port + " " + System.Convert.ToString(handleSerialPort);
            else
                label1.Text = "opened " + port + System.Convert.ToString(handleSerialPort);

        }

        private void btnReadFile_Click(object sender, EventArgs e)
        {
            int result = -1;
            bCycle = true;
            int nNumberOfBytesToRead = 40;
            int nBytesRead = 0;
            // The loop is entered only while a handle is held, so with no open port the label just
            // shows the error.
            if (handleSerialPort != -1)
                while (bCycle)
                {
                    // A fresh 40-byte buffer is made on each pass, so bytes from an earlier read
                    // never appear in this one.
                    Byte[] Buffer = new Byte[nNumberOfBytesToRead];
                    // ReadFile returns 0 on failure and nonzero on success. The count goes into
                    // nBytesRead, and the zero last argument makes the read synchronous.
                    result = ReadFile(handleSerialPort, Buffer, nNumberOfBytesToRead,
                        ref nBytesRead, new System.IntPtr(0));
                    // The byte count is clamped to the range 0 to 40, so decoding stays inside
                    // the buffer. For example, 12 bytes read shows 12 characters, and 0 bytes
                    // read shows empty text.
                    if (result < 1)
                        label1.Text = "Error: Unable to read from " + port + " " + System.Convert.ToString(result);
                    else
                        label1.Text =
                            System.Text.Encoding.GetEncoding("ASCII").GetString(Buffer, 0,
                                 Math.Max(0, Math.Min(nBytesRead, nNumberOfBytesToRead)));
                    // Lets button clicks and the form closing run during the loop; without this,
                    // the UI freezes and bCycle can never be cleared.
                    System.Windows.Forms.Application.DoEvents();
                }
            else
                label1.Text = "Error: Comm Port not open";
        }

        private void btnConfigure_Click(object sender, EventArgs e)
        {
            if (handleSerialPort != -1)
            {
                DCB dcb = default(DCB);

                // Fills dcb with the port's current settings, so fields not assigned below keep
                // their values; the old baud rate for the message is taken from here.
                GetCommState(handleSerialPort, ref dcb);

                string lOldBR = dcb.BaudRate.ToString();

                int newBaudRate = Baudrate;
                // Text that is not a number, such as "96k", throws; the empty catch keeps
                // newBaudRate at the Baudrate fallback.
                try
                {
                    newBaudRate = System.Convert.ToInt32(textBox2.Text);
                }
                catch
                {
                }

                dcb.BaudRate = newBaudRate;
                dcb.fBits = 1					/* fBinary: Binary Mode (skip EOF check)*/
                    | 1 << 1					/* fParity: Enable Parity Check*/
                    | 0 << 2					/* fOutxCtsFlow: CTS Output Flow Control		*/
                    | 0 << 3					/* fOutxDsrFlow: DSR Output Flow Control*/
                    | 1 << 4					/* fDtrControl (2 bits): DTR Flow Control*/
                    | 0 << 6					/* fDsrSensitivity: DSR Sensitivity*/
                    | 1 << 7					/* fTXContinueOnXoff: Continue TX when Xoff Sent */
                    | 0 << 8					/* fOutX: Output Soft (XON/XOFF) Flow Control*/
                    | 0 << 9					/* fInX: In Soft (XON/XOFF) Flow Control*/
                    | 0 << 10					/* fErrorChar: Enable Error Replacement */
                    | 0 << 11					/* fNull: Enable Null Stripping*/
                    | 1 << 12					/* fRtsControl (2 bits): Rts Flow Control*/
                    | 0 << 14;					/* fAbortOnError: Abort all Reads and Writes on Error*/
                // Together with the next two lines, this gives 8 data bits, no parity and one stop
                // bit, as the value comments list.
                dcb.ByteSize = 8; //ByteSize				/* Number of Bits/Byte, 4-8*/
                dcb.Parity = 0; //Parity				/* 0-None, 1-Odd, 2-Even, 3-Mark, 4-Space*/
                dcb.StopBits = 0; //StopBits				/* 0,1,2 = 1, 1.5, 2 */

                int result = SetCommState(handleSerialPort, ref dcb);
                // SetCommState returns zero on failure, so the label then shows a result of 0.
                if (result == 0)
                {
                    label1.Text = "Error Setting State. Result: " + result.ToString();
                }
                else
                {
                    label1.Text = "was: " + lOldBR + " baud, setting to: " + newBaudRate.ToString() + " baud.";
                }

            }
            else
                label1.Text = "Error: Comm Port not open";


        }

        private void btnCloseFile_Click(object sender, EventArgs e)
        {
            CloseComm(ref handleSerialPort, port);

        }

        private void Form1_Closed(object sender, System.EventArgs e)
        {
            // Closing the form releases the handle and stops a running read loop.
            CloseComm(ref handleSerialPort, port);

        }

        private void CloseComm(ref int hComm, string strPort)
        {
            // Clearing the flag before closing makes a running read loop exit at its next check,
            // once DoEvents returns.
            bCycle = false; // kill a cycle if it's going
            if (hComm != -1)
            {
                int result = CloseHandle(hComm);
                if (result < 1)
                    label1.Text = "Error: Failed to close " + strPort;
                else
                {
                    label1.Text = "Closed " + strPort + " Successfully";
                    // hComm is passed by ref, so this resets the field itself; after a failed
                    // close the handle is kept, so a later call tries again.
                    hComm = -1;
                }
            }
        }

        #endregion
    }
}
