using System;

namespace LoCo.Src.FileManagement.Help.JPG
{
    /// <summary>
    /// Konkretní položka zakódování v RunLengthCoding AC pro metodu DCT
    /// </summary>
    public class RLC_AC
    {
        /// <summary>
        /// Počet opakování
        /// </summary>
        public int run { get; protected set; }
        /// <summary>
        /// Velikost předponového kódu v bitech
        /// </summary>
        public int size { get; protected set; }
        /// <summary>
        /// Hodnota prefixu
        /// </summary>
        public int value { get; protected set; }
        /// <summary>
        /// True only for entries built with the two-argument constructor, which carry no value; the
        /// string and three-argument constructors leave it false.
        /// </summary>
        public bool special { get; protected set; }


        public RLC_AC(int run, int size, int value)
        {
            this.run = run;
            this.size = size;
            this.value = value;
            special = false;
        }
        /// <summary>
        /// Run and size only, with value forced to 0 and special set, for entries that carry no
        /// amplitude bits.
        /// </summary>
        public RLC_AC(int run, int size)
        {
            this.run = run;
            this.size = size;
            value = 0;
            special = true;
        }
        /// <summary>
        /// Parses exactly two hex digits, run then size, so "F0" gives run 15 and size 0; any other
        /// length throws, and a non-hex character makes Convert throw.
        /// </summary>
        public RLC_AC(string code)
        {
            if (code.Length != 2)
                throw new ArgumentOutOfRangeException();

            // převod z HEX tvaru
            string str = code[0].ToString();
            run = Convert.ToInt32(str, 16);
            str = code[1].ToString();
            size = Convert.ToInt32(str, 16);

            // zbytek bezpečně
            this.run = run;
            this.size = size;
            value = 0;
            special = false;
        }


        /// <summary>
        /// "HEX číslo"
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Inverse of the string constructor only while run and size are each 0 to 15; a larger
            // value prints more than one hex digit.
            return String.Format("{0:X}{1:X}", run, size);
        }
    }
}
