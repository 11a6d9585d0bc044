/*
 * RecorderParams holds the capture settings and builds the AVI writer and its single video stream;
 * Recorder creates them in its constructor and at once starts a background thread that copies the
 * screen area into a bitmap, packs its pixels into a byte buffer and writes one frame per interval
 * until Dispose signals the stop event.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Threading;
using SharpAvi;
using SharpAvi.Codecs;
using SharpAvi.Output;

namespace CommonUIHelper
{
    /// <summary>What to record: the output file, frame rate, codec, quality (1-100) and the screen area.</summary>
    public class RecorderParams
    {
        public RecorderParams(string fileName, int framesPerSecond, FourCC codec, int quality, int x, int y, int width, int height)
        {
            FileName = fileName;
            // A frame rate of zero or less becomes 10, and the size is at least 1x1 so the bitmap
            // and buffer can be created.
            FramesPerSecond = framesPerSecond > 0 ? framesPerSecond : 10;
            Codec = codec;
            Quality = quality;
            Bounds = new Rectangle(x, y, Math.Max(width, 1), Math.Max(height, 1));
        }

        public string FileName { get; private set; }
        public int FramesPerSecond { get; private set; }
        public FourCC Codec { get; private set; }
        public int Quality { get; private set; }
        public Rectangle Bounds { get; private set; }

        /// <summary>
        /// A new AVI writer with one video stream for the area. Uncompressed frames are kept as
        /// they are; every other codec is written as Motion JPEG, the one compressed encoder at hand.
        /// </summary>
        internal AviWriter CreateWriter(out IAviVideoStream stream)
        {
            AviWriter writer = new AviWriter(FileName) { FramesPerSecond = FramesPerSecond };
            stream = Codec == KnownFourCCs.Codecs.Uncompressed
                ? writer.AddUncompressedVideoStream(Bounds.Width, Bounds.Height)
                : writer.AddMotionJpegVideoStream(Bounds.Width, Bounds.Height, Quality);
            return writer;
        }
    }

    /// <summary>Records the screen area into a video file from its creation until it is disposed.</summary>
    public class Recorder : IDisposable
    {
        private readonly RecorderParams m_Params;
        private readonly AviWriter m_Writer;
        private readonly IAviVideoStream m_Stream;
        private readonly Thread m_Thread;
        private readonly ManualResetEvent m_Stop = new ManualResetEvent(false);

        public Recorder(RecorderParams recorderParams)
        {
            m_Params = recorderParams;
            m_Writer = recorderParams.CreateWriter(out m_Stream);
            m_Thread = new Thread(RecordScreen) { Name = "Recorder", IsBackground = true };
            m_Thread.Start();
        }

        public void Dispose()
        {
            // The order matters: the thread must finish its last WriteFrame before the writer is
            // closed, and the event is closed only after nothing waits on it.
            m_Stop.Set();
            m_Thread.Join();
            m_Writer.Close();
            m_Stop.Close();
        }

        private void RecordScreen()
        {
            Rectangle bounds = m_Params.Bounds;
            TimeSpan frameInterval = TimeSpan.FromSeconds(1.0 / m_Params.FramesPerSecond);
            // Four bytes per pixel for 32bpp: a 640x480 area needs 1,228,800 bytes.
            byte[] buffer = new byte[bounds.Width * bounds.Height * 4];
            using (Bitmap bitmap = new Bitmap(bounds.Width, bounds.Height, PixelFormat.Format32bppRgb))
            {
                do
                {
                    DateTime start = DateTime.UtcNow;
                    using (Graphics g = Graphics.FromImage(bitmap))
                    {
                        try
                        {
                            g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size);
                        }
                        catch (Exception)
                        {
                            // an unreadable screen gives the previous picture again
                        }
                    }
                    BitmapData data = bitmap.LockBits(new Rectangle(Point.Empty, bounds.Size), ImageLockMode.ReadOnly, PixelFormat.Format32bppRgb);
                    // Rows are copied one by one so the buffer is packed at width times four bytes
                    // per row whatever Stride the locked bitmap uses.
                    for (int row = 0; row < bounds.Height; row++)
                        Marshal.Copy(data.Scan0 + row * data.Stride, buffer, row * bounds.Width * 4, bounds.Width * 4);
                    bitmap.UnlockBits(data);
                    // Every frame is written as a key frame.
                    m_Stream.WriteFrame(true, buffer, 0, buffer.Length);

                    // The capture time is subtracted from the interval: at 10 fps a 30 ms capture
                    // leaves a 70 ms wait, and a slower capture waits zero so the next frame
                    // starts at once.
                    TimeSpan wait = frameInterval - (DateTime.UtcNow - start);
                    if (wait < TimeSpan.Zero)
                        wait = TimeSpan.Zero;
                    // Waiting on the stop event instead of sleeping lets Dispose end the loop
                    // without waiting out the interval.
                    if (m_Stop.WaitOne(wait))
                        break;
                }
                while (true);
            }
        }
    }
}
