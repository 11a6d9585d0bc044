// Stand-in for the SharpAvi library: AviWriter, which writes video streams into a RIFF AVI file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SharpAvi.Output
{
    public interface IAviVideoStream
    {
        int Width { get; }
        int Height { get; }
        BitsPerPixel BitsPerPixel { get; }
        FourCC Codec { get; }

        /// <summary>
        /// Writes one frame. For a stream added with AddVideoStream the bytes are the frame as
        /// stored (bottom-up rows for uncompressed frames); encoding streams take a 32-bit BGR
        /// image with its top row first.
        /// </summary>
        void WriteFrame(bool isKeyFrame, byte[] frameData, int startIndex, int count);
    }

    /// <summary>
    /// Writes an AVI 1.0 file: RIFF 'AVI ' with the headers (hdrl: avih, one strl with strh and
    /// strf per stream), the frames (movi: one chunk per frame) and the index (idx1). Streams are
    /// added before the first frame; Close writes the index and the final counts. Without the
    /// OpenDML extension a file holds up to 2 GB.
    /// </summary>
    public class AviWriter : IDisposable
    {
        private const int MainHeaderSize = 56;
        private const int StreamHeaderSize = 56;
        private const int BitmapInfoHeaderSize = 40;
        private const uint HasIndexFlag = 0x10;
        private const uint KeyFrameFlag = 0x10;

        private readonly object m_Lock = new object();
        private readonly FileStream m_File;
        private readonly BinaryWriter m_Writer;
        private readonly List<AviVideoStream> m_Streams = new List<AviVideoStream>();
        private readonly List<IndexEntry> m_Index = new List<IndexEntry>();
        private long m_MoviListPosition = -1;
        private uint m_MaxChunkSize;
        private bool m_Closed;

        public AviWriter(string fileName)
        {
            m_File = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.Read);
            m_Writer = new BinaryWriter(m_File, Encoding.ASCII);
        }

        public decimal FramesPerSecond { get; set; } = 1;

        public IAviVideoStream AddVideoStream(int width, int height, BitsPerPixel bitsPerPixel)
        {
            return AddVideoStream(width, height, bitsPerPixel, KnownFourCCs.Codecs.Uncompressed);
        }

        /// <summary>
        /// A stream whose frames are stored as written, in the given codec.
        /// </summary>
        public IAviVideoStream AddVideoStream(int width, int height, BitsPerPixel bitsPerPixel, FourCC codec)
        {
            if (width <= 0 || height <= 0)
            {
                throw new ArgumentOutOfRangeException(width <= 0 ? nameof(width) : nameof(height));
            }
            lock (m_Lock)
            {
                if (m_MoviListPosition >= 0 || m_Closed)
                {
                    throw new InvalidOperationException("Streams can only be added before the first frame is written.");
                }
                AviVideoStream stream = new AviVideoStream(this, m_Streams.Count, width, height, bitsPerPixel, codec);
                m_Streams.Add(stream);
                return stream;
            }
        }

        public void Close()
        {
            lock (m_Lock)
            {
                if (m_Closed)
                {
                    return;
                }
                m_Closed = true;
                if (m_MoviListPosition < 0)
                {
                    WriteHeaders();
                }
                long moviEnd = m_File.Position;
                // Only an AVI 1.0 idx1 index is written, so files here stay under the 2 GB RIFF
                // limit. The library's AviWriter by default writes OpenDML (AVI 2.0) indexes
                // instead, and emits idx1 only when asked to.
                m_Writer.Write(Encoding.ASCII.GetBytes("idx1"));
                m_Writer.Write((uint)(m_Index.Count * 16));
                foreach (IndexEntry entry in m_Index)
                {
                    m_Writer.Write(entry.ChunkId);
                    m_Writer.Write(entry.IsKeyFrame ? KeyFrameFlag : 0u);
                    m_Writer.Write(entry.Offset);
                    m_Writer.Write(entry.Length);
                }
                long fileEnd = m_File.Position;
                // The headers are written again, now with the frame counts and sizes; they keep
                // their length, so the frames after them stay where they are.
                m_File.Position = 0;
                WriteHeaders();
                m_File.Position = m_MoviListPosition + 4;
                m_Writer.Write((uint)(moviEnd - m_MoviListPosition - 8));
                m_File.Position = 4;
                m_Writer.Write((uint)(fileEnd - 8));
                m_Writer.Close();
            }
        }

        public void Dispose()
        {
            Close();
        }

        internal void WriteFrame(AviVideoStream stream, bool isKeyFrame, byte[] frameData, int startIndex, int count)
        {
            if (frameData == null)
            {
                throw new ArgumentNullException(nameof(frameData));
            }
            if (startIndex < 0 || count < 0 || startIndex + count > frameData.Length)
            {
                throw new ArgumentOutOfRangeException(nameof(count));
            }
            lock (m_Lock)
            {
                if (m_Closed)
                {
                    throw new ObjectDisposedException(nameof(AviWriter));
                }
                if (m_MoviListPosition < 0)
                {
                    WriteHeaders();
                }
                uint chunkId = FourCCValue(string.Format("{0:D2}{1}", stream.Index,
                    stream.Codec == KnownFourCCs.Codecs.Uncompressed ? "db" : "dc"));
                // Index offsets count from the list type 'movi', 8 bytes into the list.
                m_Index.Add(new IndexEntry(chunkId, isKeyFrame, (uint)(m_File.Position - m_MoviListPosition - 8), (uint)count));
                m_Writer.Write(chunkId);
                m_Writer.Write((uint)count);
                m_Writer.Write(frameData, startIndex, count);
                if (count % 2 == 1)
                {
                    m_Writer.Write((byte)0);
                }
                m_MaxChunkSize = Math.Max(m_MaxChunkSize, (uint)count);
                stream.FramesWritten++;
            }
        }

        private void WriteHeaders()
        {
            uint scale = 1;
            while (FramesPerSecond * scale != decimal.Truncate(FramesPerSecond * scale) && scale < 1000000)
            {
                scale *= 10;
            }
            uint rate = (uint)decimal.Round(FramesPerSecond * scale);
            AviVideoStream first = m_Streams.Count > 0 ? m_Streams[0] : null;
            int streamListSize = 4 + (8 + StreamHeaderSize) + (8 + BitmapInfoHeaderSize);

            WriteFourCC("RIFF");
            m_Writer.Write(0u);
            WriteFourCC("AVI ");
            WriteFourCC("LIST");
            m_Writer.Write((uint)(4 + 8 + MainHeaderSize + m_Streams.Count * (8 + streamListSize)));
            WriteFourCC("hdrl");

            WriteFourCC("avih");
            m_Writer.Write((uint)MainHeaderSize);
            m_Writer.Write((uint)decimal.Round(1000000m / FramesPerSecond));
            m_Writer.Write((uint)Math.Min(uint.MaxValue, m_MaxChunkSize * FramesPerSecond));
            m_Writer.Write(0u);
            m_Writer.Write(HasIndexFlag);
            m_Writer.Write((uint)(first != null ? first.FramesWritten : 0));
            m_Writer.Write(0u);
            m_Writer.Write((uint)m_Streams.Count);
            m_Writer.Write(m_MaxChunkSize);
            m_Writer.Write((uint)(first != null ? first.Width : 0));
            m_Writer.Write((uint)(first != null ? first.Height : 0));
            m_Writer.Write(new byte[16]);

            foreach (AviVideoStream stream in m_Streams)
            {
                WriteFourCC("LIST");
                m_Writer.Write((uint)streamListSize);
                WriteFourCC("strl");

                WriteFourCC("strh");
                m_Writer.Write((uint)StreamHeaderSize);
                WriteFourCC("vids");
                m_Writer.Write(stream.Codec.Value);
                m_Writer.Write(0u);
                m_Writer.Write((ushort)0);
                m_Writer.Write((ushort)0);
                m_Writer.Write(0u);
                m_Writer.Write(scale);
                m_Writer.Write(rate);
                m_Writer.Write(0u);
                m_Writer.Write((uint)stream.FramesWritten);
                m_Writer.Write(m_MaxChunkSize);
                m_Writer.Write(uint.MaxValue);
                m_Writer.Write(0u);
                m_Writer.Write((short)0);
                m_Writer.Write((short)0);
                m_Writer.Write((short)stream.Width);
                m_Writer.Write((short)stream.Height);

                // strf: a BITMAPINFOHEADER; a positive height means the rows are stored bottom-up.
                int stride = (stream.Width * (int)stream.BitsPerPixel / 8 + 3) & ~3;
                WriteFourCC("strf");
                m_Writer.Write((uint)BitmapInfoHeaderSize);
                m_Writer.Write((uint)BitmapInfoHeaderSize);
                m_Writer.Write(stream.Width);
                m_Writer.Write(stream.Height);
                m_Writer.Write((ushort)1);
                m_Writer.Write((ushort)stream.BitsPerPixel);
                m_Writer.Write(stream.Codec.Value);
                m_Writer.Write((uint)(stride * stream.Height));
                m_Writer.Write(0);
                m_Writer.Write(0);
                m_Writer.Write(0u);
                m_Writer.Write(0u);
            }

            m_MoviListPosition = m_File.Position;
            WriteFourCC("LIST");
            m_Writer.Write(0u);
            WriteFourCC("movi");
        }

        private void WriteFourCC(string code)
        {
            m_Writer.Write(FourCCValue(code));
        }

        private static uint FourCCValue(string code)
        {
            return new FourCC(code).Value;
        }

        private struct IndexEntry
        {
            public readonly uint ChunkId;
            public readonly bool IsKeyFrame;
            public readonly uint Offset;
            public readonly uint Length;

            public IndexEntry(uint chunkId, bool isKeyFrame, uint offset, uint length)
            {
                ChunkId = chunkId;
                IsKeyFrame = isKeyFrame;
                Offset = offset;
                Length = length;
            }
        }
    }

    internal class AviVideoStream : IAviVideoStream
    {
        private readonly AviWriter m_Writer;

        public AviVideoStream(AviWriter writer, int index, int width, int height, BitsPerPixel bitsPerPixel, FourCC codec)
        {
            m_Writer = writer;
            Index = index;
            Width = width;
            Height = height;
            BitsPerPixel = bitsPerPixel;
            Codec = codec;
        }

        public int Index { get; private set; }
        public int Width { get; private set; }
        public int Height { get; private set; }
        public BitsPerPixel BitsPerPixel { get; private set; }
        public FourCC Codec { get; private set; }
        public int FramesWritten { get; internal set; }

        public void WriteFrame(bool isKeyFrame, byte[] frameData, int startIndex, int count)
        {
            m_Writer.WriteFrame(this, isKeyFrame, frameData, startIndex, count);
        }
    }
}
