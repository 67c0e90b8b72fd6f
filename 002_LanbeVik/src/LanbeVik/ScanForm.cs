/*
 * Runs one scan request for a socket client inside a hidden, transparent form. The Shown event
 * calls scan, which picks a TWAIN source, configures it from the request header and acquires
 * pages. Each page goes to a temp JPEG that is passed to the SocketHandler, and then the outcome
 * is reported through scanCompleted before the form closes. The header is shared state: it carries
 * the request (isduplex, isbatch, version) in, and the result flags (noscanners, emptyadf,
 * aborttran, completed) out. scanSent records that a report was made, so a close with no report
 * still sends an abort. The button handlers drive a snap, review, crop and send cycle for a camera
 * preview, and setMode switches it between preview and review.
 */
using Dynamsoft.DotNet.TWAIN.Enums;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using System.Diagnostics;
using System.Runtime.InteropServices;
using Dynamsoft.DotNet.TWAIN;

namespace LanbeVik
{
    public partial class ScanForm : Form
    {
        /// <summary>
        /// Receives each image and the final completion report.
        /// </summary>
        private SocketHandler handler;
        private RXCONN_HDR header;
        /// <summary>
        /// Path of the temp file for the next image. It is replaced after every send so that each
        /// image gets its own file.
        /// </summary>
        private string scanout;
        private ScannerConfig config;
        [DllImport("user32.dll", SetLastError = true)]
        static extern uint GetWindowThreadProcessId(IntPtr hWnd, out uint lpdwProcessId);

        [DllImport("user32.dll")]
        static extern uint GetWindowThreadProcessId(IntPtr hWnd, IntPtr ProcessId);

        [DllImport("kernel32.dll")]
        static extern uint GetCurrentThreadId();

        [DllImport("user32.dll")]
        static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        static extern bool AttachThreadInput(uint idAttach, uint idAttachTo, bool fAttach);

        [DllImport("user32.dll", SetLastError = true)]
        static extern bool BringWindowToTop(IntPtr hWnd);

        [DllImport("user32.dll", SetLastError = true)]
        static extern bool BringWindowToTop(HandleRef hWnd);

        [DllImport("user32.dll")]
        static extern bool ShowWindow(IntPtr hWnd, uint nCmdShow);

        /// <summary>
        /// Set to true right after each scanCompleted call in this form, and checked by
        /// ScanForm_FormClosing.
        /// </summary>
        bool scanSent = false;

        public ScanForm(ScannerConfig config, SocketHandler socketHandler, RXCONN_HDR rxconnectHeader)
        {
            this.Visible = false;
            this.handler = socketHandler;
            this.header = rxconnectHeader;
            this.scanout = System.IO.Path.GetTempFileName();
            this.config = config;
            InitializeComponent();
            // Fills the list with 0°, 90°, 180° and 270° in index order. SelectedIndex 0 to 3 can
            // then be cast straight to the rotation enum and stored as config.camRotation.
            for (int i = 0; i < 4; i++)
            {
                int degree = 90 * i;
                string strDegree = degree.ToString() + "°";
                this.cbxRotateType.Items.Add(strDegree);
            }
            this.twain.LicenseKeys = "YOUR_DYNAMSOFT_LICENSE_KEY";
            // Lists webcams alongside document scanners, and isWebcam later tells them apart.
            this.twain.SupportedDeviceType = EnumSupportedDeviceType.SDT_ALL;

        }

        /// <summary>
        /// Forcibly ends every process with that image name and blocks until taskkill exits. Its
        /// exit code is not checked, so the process not running does not stop the scan.
        /// </summary>
        private void killDSSC()
        {
            Process taskkill = new Process();
            taskkill.StartInfo.CreateNoWindow = true;
            taskkill.StartInfo.UseShellExecute = false;
            taskkill.StartInfo.Verb = "runas";
            taskkill.StartInfo.RedirectStandardError = true;
            taskkill.StartInfo.RedirectStandardOutput = true;

            taskkill.StartInfo.FileName = "taskkill";
            taskkill.StartInfo.Arguments = "/F /IM DSSCN.exe";
            taskkill.Start();
            taskkill.WaitForExit();
            taskkill.Dispose();
        }

        private bool isWebcam(string scannerName)
        {
            if (twain.GetSourceType(getIndexForScannerName(scannerName)) == Dynamsoft.DotNet.TWAIN.Enums.EnumDeviceType.SDT_WEBCAM)
                return true;
            return false;
        }

        /// <summary>
        /// Linear search that returns the first exact, case-sensitive name match, or -1 when no
        /// source has that name.
        /// </summary>
        private short getIndexForScannerName(string scannerName)
        {
            for (short i = 0; i < twain.SourceCount; i++)
            {
                if (scannerName == twain.SourceNameItems(i))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Reports exactly one of these outcomes: no scanners, cancelled selection, failed open,
        /// empty feeder, or a transfer followed by completion. Each of these paths ends by closing
        /// the form.
        /// </summary>
        public void scan()
        {
            short ix = -1;
            int count = twain.SourceCount;
            short j = 0;

            // With zero sources, it reports noscanners and closes without touching any device.
            if (count == 0)
            {
                SocketHandler.log("Source count is 0");
                header.noscanners = true;
                this.handler.scanCompleted(header);
                scanSent = true;
                HideOrCloseFormSafely(false, this);
            }
            else
            {
                killDSSC(); //kill the scanner device software executable
                // With several sources, the configured default is used only when useDefaultScanner
                // is on and promptEveryScan is off. If that default is not found, a message is
                // shown and the selection dialog follows. Cancelling the dialog aborts, and a lone
                // source is taken at index 0 without asking.
                if (twain.SourceCount > 1)
                {
                    if (config.useDefaultScanner && !config.promptEveryScan)
                    {
                        ix = getIndexForScannerName(config.defaultScannerName);
                        if (ix == -1)
                        {
                            MessageBox.Show("Unable to find source called: " + config.defaultScannerName);
                            if (!twain.SelectSource())
                            {
                                //scan canceled
                                exitScanWithError();
                                return;
                            }

                        }
                        else
                        {
                            twain.SelectSourceByIndex(ix);
                        }
                    }
                    else if (!twain.SelectSource())
                    {
                        //scan canceled
                        exitScanWithError();
                        return;
                    }
                }
                else
                {
                    twain.SelectSourceByIndex(0);
                }
                SocketHandler.log("Using scanner:" + twain.CurrentSourceName);

                // A document scanner keeps the form and control hidden and closes the source, so
                // the OpenSource below starts fresh. A webcam instead gets its preview wired into
                // the picture box and its resolutions listed.
                if (!isWebcam(twain.CurrentSourceName))
                {
                    SocketHandler.log("Using standard HC Scanner");
                    this.Visible = false;
                    twain.Visible = false;
                    twain.CloseSource();
                }
                else
                {
                    SocketHandler.log("Using cam scanner");
                    // camRotation must be 0 to 3, because the list holds four items and WinForms
                    // throws ArgumentOutOfRangeException for other indexes.
                    cbxRotateType.SelectedIndex = config.camRotation;
                    this.twain.IfShowUI = true;
                    this.twain.SetVideoContainer(this.pictureBoxScanVideo);
                    ResizeVideoWindow(cbxRotateType.SelectedIndex % 4);

                    cbxResolution.Items.Clear();
                    //setting the media type and resolution for the cam :
                    List<Dynamsoft.DotNet.TWAIN.WebCamera.CamResolution> resolutions = twain.ResolutionForCamList;
                    List<string> mediaTypes = twain.MediaTypeList;
                    SocketHandler.log("Adding Resolutions");
                    if (resolutions != null)
                    {
                        foreach (Dynamsoft.DotNet.TWAIN.WebCamera.CamResolution resolution in resolutions)
                            cbxResolution.Items.Add(resolution.Width + " X " + resolution.Height);
                    }
                    // With no saved resolution, the list is disabled and the camera keeps its own
                    // default.
                    if (config.camResolution != null)
                    {
                        SocketHandler.log("Adding MediaTypes : " + config.camResolution);
                        if (mediaTypes != null)
                        {
                            // Tries each media type in turn and applies the saved resolution after
                            // each one. It stops once the camera's current resolution, as text,
                            // equals the saved string; if none matches, the last media type tried
                            // stays set.
                            foreach (string mediaType in mediaTypes)
                            {
                                if (twain.ResolutionForCam.ToString() == config.camResolution) break;
                                SocketHandler.log("Trying " + mediaType);
                                twain.MediaType = mediaType;
                                // An empty saved string skips setting the resolution. Malformed
                                // text makes Int32.Parse throw, and nothing here catches it.
                                if (config.camResolution.Length > 0)
                                    twain.ResolutionForCam = new Dynamsoft.DotNet.TWAIN.WebCamera.CamResolution(Int32.Parse(config.camResolution.Split(' ')[0]), Int32.Parse(config.camResolution.Split(' ')[2]));
                            }
                        }
                        // Setting the selection raises cbxResolution_SelectedIndexChanged, which
                        // applies the value to the camera and writes it back into config.
                        if (cbxResolution.Items.Count > 0)
                            if (config.camResolution != null && cbxResolution.Items.Contains(config.camResolution))
                            {
                                cbxResolution.SelectedItem = config.camResolution;
                            }
                            else cbxResolution.SelectedIndex = 0;

                    }
                    else cbxResolution.Enabled = false;
                }

                // A failed open logs the device error and aborts through exitScanWithError.
                if (!twain.OpenSource())
                {
                    SocketHandler.log("Error opening device: " + twain.ErrorString);
                    exitScanWithError();
                }
                else
                {
                    SocketHandler.log("Device opened.");
                    twain.IfShowUI = false;
                    // Only non-webcam sources are disabled after acquiring.
                    twain.IfDisableSourceAfterAcquire = !isWebcam(twain.CurrentSourceName);

                    twain.IfDuplexEnabled = header.isduplex;
                    twain.IfFeederEnabled = header.isbatch;

                    // Batch mode allows up to 50 transfers per acquire; single mode allows exactly
                    // 1.
                    if (header.isbatch)
                    {
                        twain.XferCount = 50;
                    }
                    else
                    {
                        twain.XferCount = 1;
                    }
                    // The paper check applies only to scanners that can detect paper. An empty
                    // feeder sets emptyadf and returns before acquiring, while a feeder that
                    // cannot be checked goes ahead and scans.
                    if (!isWebcam(twain.CurrentSourceName))
                    {
                        if (twain.IfPaperDetectable)
                        {
                            SocketHandler.log("Feeder is detected and checkable");
                            if (!twain.IfFeederLoaded)
                            {
                                SocketHandler.log("ADF reports empty");
                                header.emptyadf = true;
                                twain.CloseSource();
                                this.handler.scanCompleted(header);
                                scanSent = true;
                                HideOrCloseFormSafely(false, this);
                                return;
                            }
                            else
                            {
                                SocketHandler.log("ADF reports paper");
                            }
                        }
                        else
                        {
                            SocketHandler.log("ADF is not able to be checked");
                        }
                    }

                    // A TwainException sets aborttran and leaves completed unset. Other exception
                    // types are not caught here.
                    try
                    {
                        SocketHandler.log("Begining aquire image routine");
                        twain.AcquireImage();
                        SocketHandler.log("Acquire Image Complete");
                        header.completed = true;
                    }
                    catch (TwainException e)
                    {
                        SocketHandler.log("Error scanning: " + e.Message);
                        header.aborttran = true;
                    }

                    if (!header.aborttran)
                    {
                        //we aquired an image, but there are no images in the buffer - that means 0 pages in the adf or a error aquiring - usually not a error
                        if (twain.CurrentImageIndexInBuffer == -1)
                        {
                            SocketHandler.log("Aquired image didn't produce a image (Usually means no paper in feeder)");
                            header.aborttran = true;
                            header.emptyadf = true;
                        }
                        else
                        {
                            try
                            {
                                // Clients whose header version is 11 or above get the ASCII bytes
                                // "sack" before the first image; older clients get the images
                                // directly.
                                if (header.version >= 11)
                                    this.handler.streamWrite(Encoding.ASCII.GetBytes("sack")); //start ack -- as of transmit api v11
                                // Held at false during the transfer, so an exception partway
                                // through leaves the report as incomplete.
                                header.completed = false; //until the last image is sent
                                // Each pass saves every buffered image as a JPEG and sends it.
                                // Single mode stops after the first pass. Batch mode clears the
                                // buffer, reopens the source and acquires again while the feeder
                                // reports paper, and closes the source once it is empty. For
                                // example, 3 pages in the feeder are buffered by the first
                                // acquire, all 3 are sent, and the empty feeder ends the loop.
                                while (twain.CurrentImageIndexInBuffer != -1)//when we complete scanning, the current image becomes -1 ( no images remaining in buffer )
                                {
                                    for (j = 0; j < twain.HowManyImagesInBuffer; j++)
                                    {
                                        twain.SaveAsJPEG(scanout, j);
                                        SocketHandler.log("Image Scanned " + scanout + " ix:" + j);
                                        this.handler.sendImage(scanout, header);
                                        scanout = System.IO.Path.GetTempFileName();
                                    }
                                    if (!header.isbatch)
                                    {
                                        //we are not in batch mode, just scan 1 image and jump out of the loop
                                        break;
                                    }

                                    twain.RemoveAllImages();
                                    twain.CloseSource();
                                    twain.OpenSource();
                                    if (twain.IfFeederLoaded)
                                    {
                                        twain.XferCount = 50;
                                        twain.AcquireImage();
                                    }
                                    else
                                    {
                                        twain.CloseSource();
                                        break;
                                        //there are no more pages -- break out and transfer completed
                                    }
                                }
                                header.completed = true; //they still need to close the scanner and send it all over to join and send
                            }
                            catch (Exception e)
                            {
                                // Any save or send failure is logged and leaves completed false,
                                // and the report below is still sent.
                                SocketHandler.log("Error saving/sending scanned image : " + e.Message);
                                header.completed = false;
                            }

                        }
                    }
                    // This is the single report for the opened-device path. Setting scanSent stops
                    // FormClosing from adding an abort report.
                    this.handler.scanCompleted(header); //call this after the transfer has completed -- for the ASP.NET Version
                    scanSent = true;
                    HideOrCloseFormSafely(false, this);
                }
            }
        }

        /// <summary>
        /// Fits the camera's aspect ratio into the picture box and centres it in the spare space;
        /// it does nothing when the resolution is null or has a zero side. At 0° or 180°, the width
        /// fills the box: a 407x235 box with margins of 2 and a 1280x720 camera gives a height of
        /// 407*720/1280 = 228. That is below the usable 231, so the preview sits at y (231-228)/2 =
        /// 1.
        /// </summary>
        void ResizeVideoWindow(int iRotate)
        {
            Dynamsoft.DotNet.TWAIN.WebCamera.CamResolution res = twain.ResolutionForCam;
            if (res != null && res.Width > 0 && res.Height > 0)
            {
                if (iRotate % 2 == 0)
                {
                    int windowWidth = pictureBoxScanVideo.Width;
                    int windowHeight = pictureBoxScanVideo.Width * res.Height / res.Width;
                    int editHeight = pictureBoxScanVideo.Height - pictureBoxScanVideo.Margin.Top - pictureBoxScanVideo.Margin.Bottom - pictureBoxScanVideo.Padding.Top - pictureBoxScanVideo.Padding.Bottom;
                    if (windowHeight < editHeight)
                        twain.ResizeVideoWindow(0, (editHeight - windowHeight) / 2, windowWidth, windowHeight);

                    else twain.ResizeVideoWindow(0, 0, pictureBoxScanVideo.Width, pictureBoxScanVideo.Height);
                }
                else
                {

                    // At 90° or 270° the height fills the box, and the ratio is inverted because
                    // the picture is turned. For a 1280x720 camera, the width is 235*720/1280 =
                    // 132 against a usable 403, so the preview sits at x (403-132)/2 = 135.
                    int windowHeight = pictureBoxScanVideo.Height;
                    int windowWidth = pictureBoxScanVideo.Height * res.Height / res.Width;
                    int editWidth = pictureBoxScanVideo.Width - pictureBoxScanVideo.Margin.Right - pictureBoxScanVideo.Margin.Left - pictureBoxScanVideo.Padding.Right - pictureBoxScanVideo.Padding.Left;
                    if (windowWidth < editWidth)
                        twain.ResizeVideoWindow((editWidth - windowWidth) / 2, 0, windowWidth, windowHeight);
                    else twain.ResizeVideoWindow(0, 0, pictureBoxScanVideo.Width, pictureBoxScanVideo.Height);
                }
            }
        }

        /// <summary>
        /// Any transfer error shows the device's code and message, then aborts the whole scan.
        /// </summary>
        private void twain_OnTransferError()
        {
            MessageBox.Show("Code: " + twain.ErrorCode + " Message: " + twain.ErrorString);
            exitScanWithError();
        }

        /// <summary>
        /// true selects preview mode (Snap, Cancel, Snap'n Go) and false selects review mode
        /// (Another, Remove, Crop, with Go enabled). The click handlers branch on these button
        /// texts, so renaming a label changes what the button does. Snap is disabled once two
        /// images are in the buffer.
        /// </summary>
        private void setMode(bool toVideo)
        {
            cbxRotateType.Enabled = toVideo;
            pictureBoxScanVideo.Visible = toVideo;
            buttonSnap.Text = toVideo ? "Snap" : "Another";
            buttonGo.Enabled = !toVideo;
            buttonRemove.Text = toVideo ? "Cancel" : "Remove";
            buttonSnapNGo.Text = toVideo ? "Snap'n Go" : "Crop";
            if (twain.HowManyImagesInBuffer == 2) //only allow 2 images in buffer - 1 snap and 1 go
            {
                buttonSnap.Enabled = false;
            }
            else
            {
                buttonSnap.Enabled = true;
            }
        }

        private void buttonSnap_Click(object sender, EventArgs e)
        {
            if (buttonSnap.Text == "Snap")
            {
                // Snapshots are taken in black and white. "Another" reopens the source to return
                // to the live preview.
                twain.PixelType = TWICapPixelType.TWPT_BW;
                if (twain.AcquireImage()) setMode(false);
                else MessageBox.Show("Failed to acquire image.");
            }
            else
            {
                setMode(true);
                twain.SetVideoContainer(this.pictureBoxScanVideo);
                twain.OpenSource();
            }
        }

        private void pictureBoxScanVideo_SizeChanged(object sender, EventArgs e)
        {
            // Resizes only when a source is selected and the preview is showing.
            if (twain.CurrentSourceName != null && pictureBoxScanVideo.Visible)
            {
                ResizeVideoWindow(cbxRotateType.SelectedIndex % 4);
            }
        }

        private void cbxRotateType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (pictureBoxScanVideo.Visible)
            {
                // Casts the list index straight to the rotation enum, which relies on the
                // 0/90/180/270 item order. Every change is saved to the config file through the
                // handler.
                twain.RotateVideo((EnumVideoRotateType)(cbxRotateType.SelectedIndex));
                ResizeVideoWindow(cbxRotateType.SelectedIndex % 4);
                config.camRotation = cbxRotateType.SelectedIndex;
                handler.writeConfigFile(config);
            }
        }

        private void buttonRemove_Click(object sender, EventArgs e)
        {
            // Remove deletes the current image and goes back to the preview when none are left;
            // Cancel aborts the scan.
            if (buttonRemove.Text == "Remove")
            {
                twain.RemoveImage(twain.CurrentImageIndexInBuffer);
                if (twain.HowManyImagesInBuffer == 0)
                {
                    setMode(true);
                }
                else
                {
                    setMode(false);
                }
            }
            else
            {
                exitScanWithError();
            }
        }

        /// <summary>
        /// Shows the form, marks aborttran, reports and closes. It is also reached from FormClosing
        /// when no report has been sent yet.
        /// </summary>
        private void exitScanWithError()
        {
            this.Visible = true;
            SocketHandler.log("Exiting scanform with error");
            header.aborttran = true;
            handler.scanCompleted(header);
            scanSent = true; //don't worry about aborting this, its been canceled
            HideOrCloseFormSafely(false, this);
        }

        private void buttonSnapNGo_Click(object sender, EventArgs e)
        {
            if (buttonSnapNGo.Text == "Crop")
            {
                // The selection is passed as left, top, right, bottom. For example, a rectangle at
                // (10,20) of size 100x50 crops to 10,20,110,70, and an empty selection only shows
                // a warning.
                System.Drawing.Rectangle cropRect = twain.GetSelectionRect(twain.CurrentImageIndexInBuffer);
                if (cropRect.IsEmpty)
                    MessageBox.Show("Please select the rectangle area first!",
                        "Warning Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                else twain.Crop(twain.CurrentImageIndexInBuffer, cropRect.X, cropRect.Y, cropRect.X + cropRect.Width, cropRect.Y + cropRect.Height);
            }
            else
            {
                // Snap'n Go acquires a frame and runs Go straight away.
                if (twain.AcquireImage())
                    buttonGo_Click(sender, e);
                else MessageBox.Show("Failed to acquire image.");
            }
        }

        private void buttonGo_Click(object sender, EventArgs e)
        {
            // Image 0 is saved as a BMP to the current temp path. When a second image exists, it
            // goes to a new temp path and isduplex is set; otherwise isduplex is cleared.
            twain.SaveAsBMP(scanout, 0);

            if (twain.HowManyImagesInBuffer == 2)
            {
                scanout = System.IO.Path.GetTempFileName();
                twain.SaveAsBMP(scanout, 1);
                header.isduplex = true;
            }
            else header.isduplex = false;
            twain.RemoveAllImages();
            header.completed = true;

            handler.scanCompleted(header);
            scanSent = true;
            HideOrCloseFormSafely(false, this); //this also terminates the thread
        }

        delegate void HideOrCloseFormSafelyCallBack(bool isHide, Form form);
        /// <summary>
        /// Re-enters itself on the form's UI thread through Invoke when called from another thread.
        /// It closes the form only when isHide is false, and every call here passes false.
        /// </summary>
        private void HideOrCloseFormSafely(bool isHide, Form form)
        {
            if (form.InvokeRequired)
            {
                HideOrCloseFormSafelyCallBack d = new HideOrCloseFormSafelyCallBack(HideOrCloseFormSafely);
                form.Invoke(d, new object[] { isHide, form });
            }
            else if (!isHide)
            {
                form.Close();
            }
        }

        private void ScanForm_Load(object sender, EventArgs e)
        {
            // Keeps the form hidden and on top; the designer also sets its opacity to zero.
            this.Visible = false;
            this.BringToFront();
            TopMost = true;
        }

        private void cbxResolution_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Expects the "W X H" item format. A parse failure is swallowed and leaves both the
            // camera and config unchanged, and the new value is kept only in memory, not written
            // to the file.
            if (cbxResolution.Text != null)
            {
                string[] text = cbxResolution.Text.Split(' ');
                if (text.Length == 3)
                {
                    try
                    {
                        twain.ResolutionForCam = new Dynamsoft.DotNet.TWAIN.WebCamera.CamResolution(Int32.Parse(text[0]), Int32.Parse(text[2]));
                        config.camResolution = cbxResolution.SelectedItem.ToString();
                    }
                    catch
                    {
                        //failed to get value
                    }
                }
            }
        }

        private void ScanForm_Shown(object sender, EventArgs e)
        {
            // The whole scan runs inside the first Shown event on the UI thread.
            scan();
        }

        private void ScanForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            SocketHandler.log("Form closing:" + e.CloseReason.ToString());
            // A close with no report yet, such as the user shutting the window, sends an abort.
            if (!scanSent)
            {
                exitScanWithError();
            }
        }
    }
}
