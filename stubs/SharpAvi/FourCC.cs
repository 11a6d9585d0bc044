// Stand-in for the SharpAvi library: four-character codes, the known codec codes and pixel formats.
using System;
using System.Text;

namespace SharpAvi
{
    /// <summary>
    /// A four-character code as RIFF files store it: four ASCII characters read as a little-endian
    /// 32-bit value.
    /// </summary>
    public struct FourCC : IEquatable<FourCC>
    {
        private readonly uint m_Value;

        public FourCC(uint value)
        {
            m_Value = value;
        }

        /// <summary>
        /// From one to four ASCII characters; shorter codes are padded with spaces.
        /// </summary>
        public FourCC(string value)
        {
            if (value == null || value.Length == 0 || value.Length > 4)
            {
                throw new ArgumentException("A four-character code has one to four characters.", nameof(value));
            }
            byte[] bytes = Encoding.ASCII.GetBytes(value.PadRight(4, ' '));
            m_Value = BitConverter.ToUInt32(bytes, 0);
        }

        internal uint Value
        {
            get { return m_Value; }
        }

        public override string ToString()
        {
            return Encoding.ASCII.GetString(BitConverter.GetBytes(m_Value));
        }

        public bool Equals(FourCC other)
        {
            return m_Value == other.m_Value;
        }

        public override bool Equals(object obj)
        {
            return obj is FourCC && Equals((FourCC)obj);
        }

        public override int GetHashCode()
        {
            return m_Value.GetHashCode();
        }

        public static bool operator ==(FourCC left, FourCC right)
        {
            return left.Equals(right);
        }

        public static bool operator !=(FourCC left, FourCC right)
        {
            return !left.Equals(right);
        }
    }

    public static class KnownFourCCs
    {
        public static class Codecs
        {
            /// <summary>Uncompressed RGB frames (BI_RGB).</summary>
            public static readonly FourCC Uncompressed = new FourCC(0);
            public static readonly FourCC MotionJpeg = new FourCC("MJPG");
            public static readonly FourCC DivX = new FourCC("DIVX");
            public static readonly FourCC Xvid = new FourCC("XVID");
            public static readonly FourCC X264 = new FourCC("X264");
            public static readonly FourCC MicrosoftMpeg4V2 = new FourCC("MP42");
            public static readonly FourCC MicrosoftMpeg4V3 = new FourCC("MP43");
        }
    }

    public enum BitsPerPixel
    {
        Bpp24 = 24,
        Bpp32 = 32
    }
}
