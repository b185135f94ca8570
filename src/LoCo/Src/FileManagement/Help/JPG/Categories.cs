/*
 * Converts between integers and the category-plus-bits coding used by the JPG code.
 */
using System;

namespace LoCo.Src.FileManagement.Help.JPG
{
    public static class Categories
    {
        /// <summary>
        /// Returns the smallest i with |value| &lt;= 2^i - 1, which is the bit length of |value|: 0
        /// gives 0 and 5 gives 3.
        /// </summary>
        public static int GetCategory(int value)
        {
            int i = -1;

            int val = Math.Abs(value);
            int high = 0;
            // Get category or bitlength of binary
            do
            {
                i++;
                high = (int)Math.Pow(2, i) - 1;

            }
            while (val > high);

            return i;
        }
        
        /// <summary>
        /// Category 3 with value 5 gives 1 followed by the two low bits of 5 - 4, i.e. 101; value
        /// -5 inverts this to 010.
        /// </summary>
        public static BinList GetValue_Bin(int category, int value)
        {
            BinList list = new BinList();

            if (category == 0)
                return list;

            list.AddValues("1");

            int val = Math.Abs(value);

            int tmp = val - (int)Math.Pow(2, category - 1);
            list.AddValues(category-1, tmp);

            //Get complement
            if (value < 0)
            {
                list = !list;
            }

            return list;
        }

        /// <summary>
        /// Inverse of GetValue_Bin, and needs at least one bit: 010 has a leading 0, so it is
        /// inverted to 101, read as 4 + 1 = 5 and negated to -5.
        /// </summary>
        public static Int32 GetValue(BinList binstring)
        {
            bool positive = !binstring.bits[0];

            BinList tmpList = new BinList(binstring);

            int tmp = (int)Math.Pow(2, binstring.bits.Count - 1);

            uint tmpUint = 0;

            //make first bit in binlist ready
            if (positive)
                tmpList = !tmpList;

            for (int i = 0; i < binstring.bits.Count - 1; i++)
            {
                uint tmp2 = 1u << i;
                if( tmpList.bits[binstring.bits.Count - i - 1])
                                tmpUint |= tmp2;
            }

            tmp += (int)tmpUint;

            if (positive)
                tmp *= -1;

            return tmp;
        }
    }
}
