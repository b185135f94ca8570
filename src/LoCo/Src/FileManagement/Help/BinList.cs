/*
 * Keeps a bit sequence twice, as a boolean list and as a matching string of '0' and '1', and each
 * method here that builds or changes bits updates both. Sequences come from bit strings or
 * fixed-width integers, are joined with +, inverted with ! and compared by their text. WriteToFile
 * packs bits most significant first and writes a zero byte after every 0xFF. It hands back the
 * bits that fill no whole byte, unless lastByte pads them out.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace LoCo.Src.FileManagement.Help
{
    public class BinList
    {
        /// <summary>
        /// Public and settable, so outside changes here leave message out of date, and ToString and
        /// == read only message.
        /// </summary>
        public List<Boolean> bits{ get; set; }
        public String message{ get; set; }

        public BinList()
        {
            bits = new List<bool>();
            message = String.Empty;
        }

        public BinList(String binary)
        {
            bits = new List<bool>();
            message = String.Empty;
            AddValues(binary);

        }

        public BinList(BinList list)
        {
            bits = new List<bool>();
            message = String.Empty;

            foreach(bool bit in list.bits)
            {
                bits.Add(bit);
                message += (bit ? "1" : "0");
            }
        }

        public override String ToString()
        {
            return message;
        }

        /// <summary>
        /// With lastByte false, the 11 bits 10110011101 give 0xB3 and 0xA0 (101 padded with zeros).
        /// The partial 0xA0 is dropped, 101 is returned and datasize grows by 1. With lastByte
        /// true, 101 is padded with ones to 0xBF and kept, and an empty BinList is returned.
        /// </summary>
        public BinList WriteToFile(BinaryWriter file, ref long datasize, bool lastByte = false)
        {
            bool fixsize = false;
            BinList tmp = new BinList();

            List<byte> bytelist = new List<byte>();
            int ind = 0;

            //This will store the remains of the binlist in the tmp list
            if (this.bits.Count % 8 != 0 && !lastByte)
            {
                fixsize = true;
                
                int k = (int)Math.Floor((double)this.bits.Count / 8);
                int l = 8 * k;

                for (; l < this.bits.Count; l++)
                {
                    tmp.bits.Add(this.bits[l]);
                    tmp.message += (this.bits[l] ? "1" : "0");
                }
            }

            while (ind < this.bits.Count)
            {
                byte tmpbyte = 0;

                for (int i = 7; i >= 0; i--)
                {
                    byte tmp2 = 1;
                    tmp2 <<= i;

                    if (ind < bits.Count)
                    {

                        if (this.bits[ind])
                            tmpbyte |= tmp2;

                        ind++;
                    }
                    else
                    {
                        // Unused low bits of the final byte are 1 when lastByte is set and 0
                        // otherwise.
                        if (lastByte)
                            tmpbyte |= tmp2;
                    }
                }

                bytelist.Add(tmpbyte);
            }

            //Fix if the fill consits of \xff
            List<int> list = FindAllIndexesOf(bytelist, 255);

            // Inserting from the highest index down keeps the lower indexes in list valid; for
            // example, FF 12 becomes FF 00 12.
            for (int i = list.Count-1; i >= 0; i--)
            {
                bytelist.Insert(list[i] + 1, (byte)0);
            }

            // The partial byte is last and, being zero-padded, can never be 0xFF, so no stuffed
            // byte follows it.
            if (fixsize && !lastByte)
            {
                bytelist.RemoveAt(bytelist.Count - 1);
            }

            datasize += bytelist.Count;

            foreach (byte bt in bytelist)
            {
                file.Write(bt);
            }

            return tmp;
        }

        public List<Int32> FindAllIndexesOf(List<byte> list, byte value)
        {
            List<int> indexList = new List<int>();

            for (int i = 0; i < list.Count; i++)
            {
                if (list[i] == value)
                {
                    indexList.Add(i);
                }
            }

            return indexList;
        }

        public void AddValues(String binary)
        {
            foreach (char c in binary)
            {
                if (c == '1')
                {
                    bits.Add(true);
                    message += "1";
                }
                else if (c == '0')
                {
                    bits.Add(false);
                    message += "0";
                }
                
            }
        }

        /// <summary>
        /// Appends the low bitSize bits of value, most significant first, because BitArray index 0
        /// is the lowest bit; bitSize 3 with value 5 gives 101. A bitSize above 32 makes the
        /// indexer throw.
        /// </summary>
        public void AddValues(int bitSize, int value)
        {
            System.Collections.BitArray bitarray = new System.Collections.BitArray(new int[] { value });

            for (int i = bitSize - 1; i >= 0; i--)
            {
                bits.Add(bitarray[i]);

                message += bitarray[i] ? "1": "0";
            }
        }

        /// <summary>
        /// Compares text, so both operands must be non-null. Equals and GetHashCode keep reference
        /// identity, so equal sequences are == but not Equals.
        /// </summary>
        public static Boolean operator ==(BinList l1, BinList l2)
        {
            return l1.ToString() == l2.ToString();
        }

        public static Boolean operator !=(BinList l1, BinList l2)
        {
            return l1.ToString() != l2.ToString();
        }

        /// <summary>
        /// Returns an inverted copy, turning 101 into 010, and leaves the operand unchanged.
        /// </summary>
        public static BinList operator !(BinList l1)
        {
            BinList l = new BinList(l1);

            string msg = String.Empty;

            for (int i = 0; i < l.bits.Count; i++)
            {
                l.bits[i] = !l.bits[i];
                msg += (l.message[i] == '1' ? '0' : '1');
            }

            l.message = msg;

            return l;
        }

        public static BinList operator +(BinList l1, BinList l2)
        {
            BinList l = new BinList(l1);

            for(int i = 0; i < l2.bits.Count;i++ )
            {
                l.bits.Add(l2.bits[i]);
                l.message += (l2.bits[i] ? "1" : "0");
            }

            return l;
        }

        public override bool Equals(object obj)
        {
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
}
