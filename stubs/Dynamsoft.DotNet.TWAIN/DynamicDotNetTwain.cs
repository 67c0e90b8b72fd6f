// STAND-IN for the scanner SDK that RxConnect and LanbeVik use: a device's SDK that can't be had here.
// It is not that SDK: it holds only the types and members that the project's files use, written from
// their calls. Its devices are folders: every subfolder of the folder named by the environment variable
// TWAIN_STUB_SOURCES is a source, in name order, and the image files in it (name order) are its pages.
// A source whose folder holds a file "resolutions.txt" is a webcam; each line of that file is a
// resolution it offers, "WIDTHxHEIGHT", and a snapshot is its first image at that size and rotation.
// The licence key is stored and nothing more.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dynamsoft.DotNet.TWAIN.Enums;
using Dynamsoft.DotNet.TWAIN.WebCamera;

namespace Dynamsoft.DotNet.TWAIN.Enums
{
    public enum EnumSupportedDeviceType { SDT_ALL }
    public enum EnumDeviceType { SDT_SCANNER, SDT_WEBCAM }
    public enum EnumVideoRotateType { Rotate0, Rotate90, Rotate180, Rotate270 }
    public enum TWICapPixelType { TWPT_BW }
}

namespace Dynamsoft.DotNet.TWAIN.WebCamera
{
    public class CamResolution
    {
        public CamResolution(int width, int height) { Width = width; Height = height; }
        public int Width { get; }
        public int Height { get; }
        public override string ToString() { return Width + " X " + Height; }
    }
}

namespace Dynamsoft.DotNet.TWAIN.Delegate
{
    public delegate void OnTransferErrorHandler();
}

namespace Dynamsoft.DotNet.TWAIN
{
    public class TwainException : Exception
    {
        public TwainException(string message) : base(message) { }
    }

    public class DynamicDotNetTwain : Control
    {
        static readonly string[] imageExtensions = { ".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tif", ".tiff" };

        readonly string[] sources;
        readonly List<Bitmap> buffer = new List<Bitmap>();
        readonly Dictionary<short, Queue<string>> feeders = new Dictionary<short, Queue<string>>();
        short current = -1;
        bool opened;
        EnumVideoRotateType rotation;
        PictureBox videoContainer;
        TWICapPixelType? pixelType;

        public DynamicDotNetTwain()
        {
            string root = Environment.GetEnvironmentVariable("TWAIN_STUB_SOURCES");
            sources = string.IsNullOrEmpty(root) || !Directory.Exists(root) ? new string[0]
                : Directory.GetDirectories(root).OrderBy(d => d, StringComparer.Ordinal).ToArray();
            XferCount = 1;
        }

        public event Delegate.OnTransferErrorHandler OnTransferError;

        public string LicenseKeys { get; set; }
        public EnumSupportedDeviceType SupportedDeviceType { get; set; }
        public Color AnnotationFillColor { get; set; }
        public Pen AnnotationPen { get; set; }
        public Color AnnotationTextColor { get; set; }
        public Font AnnotationTextFont { get; set; }
        public bool IfShowCancelDialogWhenImageTransfer { get; set; }
        public bool IfThrowException { get; set; }
        public short LogLevel { get; set; }
        public uint PDFMarginBottom { get; set; }
        public uint PDFMarginLeft { get; set; }
        public uint PDFMarginRight { get; set; }
        public uint PDFMarginTop { get; set; }
        public uint PDFXConformance { get; set; }
        public bool IfShowUI { get; set; }
        public bool IfDisableSourceAfterAcquire { get; set; }
        public bool IfDuplexEnabled { get; set; }
        public bool IfFeederEnabled { get; set; }
        public short XferCount { get; set; }
        public string MediaType { get; set; }
        public int ErrorCode { get; private set; }
        public string ErrorString { get; private set; } = "";
        public TWICapPixelType PixelType { set { pixelType = value; } }

        public int SourceCount { get { return sources.Length; } }

        public string SourceNameItems(short index) { return Path.GetFileName(sources[index]); }

        public string CurrentSourceName { get { return current == -1 ? null : SourceNameItems(current); } }

        public EnumDeviceType GetSourceType(short index)
        {
            return index >= 0 && index < sources.Length && File.Exists(Path.Combine(sources[index], "resolutions.txt"))
                ? EnumDeviceType.SDT_WEBCAM : EnumDeviceType.SDT_SCANNER;
        }

        bool IsWebcam { get { return current != -1 && GetSourceType(current) == EnumDeviceType.SDT_WEBCAM; } }

        /// <summary>The SDK's own pick-a-source dialog: here it takes the first source.</summary>
        public bool SelectSource() { return SelectSourceByIndex(0); }

        public bool SelectSourceByIndex(short index)
        {
            if (index < 0 || index >= sources.Length) return false;
            if (index != current)
            {
                current = index;
                opened = false;
                ResolutionForCam = ResolutionForCamList.FirstOrDefault();
            }
            return true;
        }

        public List<CamResolution> ResolutionForCamList
        {
            get
            {
                var list = new List<CamResolution>();
                if (!IsWebcam) return list;
                foreach (string line in File.ReadAllLines(Path.Combine(sources[current], "resolutions.txt")))
                {
                    string[] wh = line.Split('x', 'X');
                    if (wh.Length == 2) list.Add(new CamResolution(int.Parse(wh[0].Trim()), int.Parse(wh[1].Trim())));
                }
                return list;
            }
        }

        public List<string> MediaTypeList { get { return IsWebcam ? new List<string> { "RGB24" } : new List<string>(); } }

        public CamResolution ResolutionForCam { get; set; }

        string[] Pages(short index)
        {
            return Directory.GetFiles(sources[index])
                .Where(f => imageExtensions.Contains(Path.GetExtension(f).ToLowerInvariant()))
                .OrderBy(f => f, StringComparer.Ordinal).ToArray();
        }

        Queue<string> Feeder
        {
            get
            {
                if (!feeders.ContainsKey(current)) feeders[current] = new Queue<string>(Pages(current));
                return feeders[current];
            }
        }

        public bool OpenSource()
        {
            if (current == -1)
            {
                ErrorCode = -1;
                ErrorString = "No source selected.";
                return false;
            }
            opened = true;
            ShowVideo();
            return true;
        }

        public void CloseSource() { opened = false; }

        public bool IfPaperDetectable { get { return current != -1 && !IsWebcam; } }

        public bool IfFeederLoaded { get { return current != -1 && !IsWebcam && Feeder.Count > 0; } }

        /// <summary>
        /// A scanner takes one sheet, or XferCount sheets from the feeder when it is enabled; a duplex
        /// sheet is two pages, front and back. A webcam takes one snapshot.
        /// </summary>
        public bool AcquireImage()
        {
            if (!opened && !OpenSource()) return false;
            int before = buffer.Count;
            try
            {
                if (IsWebcam)
                {
                    buffer.Add(Snapshot());
                }
                else
                {
                    int sheets = IfFeederEnabled ? XferCount : 1;
                    for (int s = 0; s < sheets && Feeder.Count > 0; s++)
                        for (int side = 0; side < (IfDuplexEnabled ? 2 : 1) && Feeder.Count > 0; side++)
                            buffer.Add(Convert(new Bitmap(Feeder.Dequeue())));
                }
            }
            catch (Exception e)
            {
                ErrorCode = -2;
                ErrorString = e.Message;
                if (IfThrowException) throw new TwainException(e.Message);
                OnTransferError?.Invoke();
                return false;
            }
            if (IfDisableSourceAfterAcquire) CloseSource();
            return buffer.Count > before;
        }

        Bitmap Snapshot()
        {
            string[] pages = Pages(current);
            if (pages.Length == 0) throw new IOException("The camera gives no picture.");
            Bitmap frame;
            using (var image = new Bitmap(pages[0]))
                frame = ResolutionForCam == null ? new Bitmap(image) : new Bitmap(image, ResolutionForCam.Width, ResolutionForCam.Height);
            frame.RotateFlip((RotateFlipType)(int)rotation);
            return Convert(frame);
        }

        Bitmap Convert(Bitmap image)
        {
            if (pixelType != TWICapPixelType.TWPT_BW) return image;
            var bw = new Bitmap(image.Width, image.Height);
            for (int y = 0; y < image.Height; y++)
                for (int x = 0; x < image.Width; x++)
                    bw.SetPixel(x, y, image.GetPixel(x, y).GetBrightness() < 0.5f ? Color.Black : Color.White);
            image.Dispose();
            return bw;
        }

        public void SetVideoContainer(PictureBox container)
        {
            videoContainer = container;
            ShowVideo();
        }

        void ShowVideo()
        {
            if (videoContainer == null || !IsWebcam || Pages(current).Length == 0) return;
            videoContainer.SizeMode = PictureBoxSizeMode.Zoom;
            videoContainer.Image = Snapshot();
        }

        public void ResizeVideoWindow(int x, int y, int width, int height)
        {
            if (videoContainer != null) videoContainer.Bounds = new Rectangle(videoContainer.Left + x, videoContainer.Top + y, width, height);
        }

        public void RotateVideo(EnumVideoRotateType rotateType)
        {
            rotation = rotateType;
            ShowVideo();
        }

        public short HowManyImagesInBuffer { get { return (short)buffer.Count; } }

        /// <summary>The last image taken, or -1 when the buffer is empty.</summary>
        public short CurrentImageIndexInBuffer { get { return (short)(buffer.Count - 1); } }

        public bool SaveAsJPEG(string fileName, int index) { return Save(fileName, index, ImageFormat.Jpeg); }

        public bool SaveAsBMP(string fileName, int index) { return Save(fileName, index, ImageFormat.Bmp); }

        bool Save(string fileName, int index, ImageFormat format)
        {
            buffer[index].Save(fileName, format);
            return true;
        }

        public void RemoveImage(short index)
        {
            buffer[index].Dispose();
            buffer.RemoveAt(index);
        }

        public void RemoveAllImages()
        {
            while (buffer.Count > 0) RemoveImage(0);
        }

        /// <summary>This stand-in has no viewer to draw a selection in, so no rectangle is selected.</summary>
        public Rectangle GetSelectionRect(short index) { return Rectangle.Empty; }

        public bool Crop(short index, int left, int top, int right, int bottom)
        {
            Bitmap cropped = buffer[index].Clone(Rectangle.FromLTRB(left, top, right, bottom), buffer[index].PixelFormat);
            buffer[index].Dispose();
            buffer[index] = cropped;
            return true;
        }
    }
}
