/*
 * Keeps an unsigned number as a fixed count of big-endian bytes, from 1 to 8, and the constructor
 * that takes data also accepts 0. SetValue keeps only the low size bytes of data, and
 * GetValue_uint reads them back through powers of 256.
 */
using System;

namespace LoCo.Src.FileManagement.Help
{
    class ByteArray
    {
        public byte[] value { get; protected set; }
        public int size { get; protected set; }

        public ByteArray(int size)
        {
            this.size = size;
            if (this.size <= 0 || this.size > 8)
                throw new IndexOutOfRangeException();

            value = new byte[size];

            for(int i= 0; i < size;i++)
            {
                value[i] = 0;
            }
        }

        public ByteArray(int size,ulong data)
        {
            this.size = size;
            if (this.size < 0 || this.size > 8)
                throw new IndexOutOfRangeException();

            SetValue(data);
        }

        /// <summary>
        /// Size 2 with data 0x1234 gives {0x12, 0x34}; bytes above the low size are dropped.
        /// </summary>
        public void SetValue(ulong data)
        {
            value = new byte[size];

            for (int i = size - 1; i >= 0; i--)
            {
                ulong mask = 255;
                mask <<= i*8;

                ulong tmp = (data & mask);
                tmp >>=  i*8;

                value[size - i - 1] = (byte)tmp;
            }
        }

        /// <summary>
        /// {0x12, 0x34} gives 18 * 256 + 52 = 4660.
        /// </summary>
        public int GetValue_uint()
        {
            int result = 0;

            for (int i = 0; i < value.Length; i++)
            {
                if (i < value.Length - 1)
                    result += (int)Math.Pow(256, value.Length - i - 1) * value[i];
                else
                    result += value[i];
            }

            return result;
        }
    }
}
