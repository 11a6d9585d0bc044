// Stand-in for the SharpAvi library: video streams that encode 32-bit BGR images as uncompressed or Motion JPEG frames.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using SharpAvi.Output;

namespace SharpAvi.Codecs
{
    public static class EncodingStreamFactory
    {
        /// <summary>
        /// A stream that stores each image as a 24-bit frame with its rows bottom-up, padded to
        /// four bytes, as uncompressed AVI frames are kept.
        /// </summary>
        public static IAviVideoStream AddUncompressedVideoStream(this AviWriter writer, int width, int height)
        {
            IAviVideoStream stream = writer.AddVideoStream(width, height, BitsPerPixel.Bpp24);
            return new EncodingVideoStream(stream, image =>
            {
                int stride = (width * 3 + 3) & ~3;
                byte[] frame = new byte[stride * height];
                for (int y = 0; y < height; y++)
                {
                    int source = y * width * 4;
                    int target = (height - 1 - y) * stride;
                    for (int x = 0; x < width; x++)
                    {
                        frame[target + x * 3] = image[source + x * 4];
                        frame[target + x * 3 + 1] = image[source + x * 4 + 1];
                        frame[target + x * 3 + 2] = image[source + x * 4 + 2];
                    }
                }
                return frame;
            });
        }

        /// <summary>
        /// A stream that stores each image as a JPEG picture of the given quality (1 to 100).
        /// </summary>
        public static IAviVideoStream AddMotionJpegVideoStream(this AviWriter writer, int width, int height, int quality)
        {
            IAviVideoStream stream = writer.AddVideoStream(width, height, BitsPerPixel.Bpp24, KnownFourCCs.Codecs.MotionJpeg);
            ImageCodecInfo jpeg = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
            return new EncodingVideoStream(stream, image =>
            {
                using (Bitmap bitmap = new Bitmap(width, height, PixelFormat.Format32bppRgb))
                using (EncoderParameters parameters = new EncoderParameters(1))
                using (MemoryStream output = new MemoryStream())
                {
                    BitmapData data = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppRgb);
                    for (int y = 0; y < height; y++)
                    {
                        Marshal.Copy(image, y * width * 4, data.Scan0 + y * data.Stride, width * 4);
                    }
                    bitmap.UnlockBits(data);
                    parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max(1, Math.Min(100, quality)));
                    bitmap.Save(output, jpeg, parameters);
                    return output.ToArray();
                }
            });
        }

        private class EncodingVideoStream : IAviVideoStream
        {
            private readonly IAviVideoStream m_Stream;
            private readonly Func<byte[], byte[]> m_Encode;

            public EncodingVideoStream(IAviVideoStream stream, Func<byte[], byte[]> encode)
            {
                m_Stream = stream;
                m_Encode = encode;
            }

            public int Width
            {
                get { return m_Stream.Width; }
            }

            public int Height
            {
                get { return m_Stream.Height; }
            }

            public BitsPerPixel BitsPerPixel
            {
                get { return m_Stream.BitsPerPixel; }
            }

            public FourCC Codec
            {
                get { return m_Stream.Codec; }
            }

            /// <summary>
            /// Takes a 32-bit BGR image of the stream's size, top row first; every encoded frame
            /// stands on its own, so each is a key frame.
            /// </summary>
            public void WriteFrame(bool isKeyFrame, byte[] frameData, int startIndex, int count)
            {
                if (count != Width * Height * 4)
                {
                    throw new ArgumentException("The image must hold width x height 32-bit pixels.", nameof(count));
                }
                byte[] image = frameData;
                if (startIndex != 0)
                {
                    image = new byte[count];
                    Array.Copy(frameData, startIndex, image, 0, count);
                }
                byte[] frame = m_Encode(image);
                m_Stream.WriteFrame(true, frame, 0, frame.Length);
            }
        }
    }
}
