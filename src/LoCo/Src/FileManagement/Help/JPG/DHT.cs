/*
 * Produces Huffman codes and per-length symbol lists for four JPEG tables (luminance and
 * chrominance, DC and AC), either from fixed tables or from symbol counts of the image being
 * encoded. For counted tables, Analyze tallies DC categories or run-length AC symbols, and
 * CreateDHT turns the tallies into Huffman tree codes keyed by symbol name. InitializeDHT, reached
 * through GetDHT or GetDHTsize, groups those codes by length, drops the "FF" placeholder and
 * rewrites the remaining codes canonically through CreateBinaryValues; GetBin_* then look codes
 * up. For reading, AssignTables takes per-length lists, rebuilds codes the same way and inverts
 * each dictionary so TryTable can map bit strings back to symbols. All of this lives in static
 * fields that stay cached per table type until Clear runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LoCo.Src.FileManagement.Help.JPG
{
    /// <summary>
    /// Every field is static, so counts, codes and cached lists are shared by all callers and carry
    /// over from one image to the next until Clear resets them.
    /// </summary>
    public static class DHT
    {
        /// <summary>
        /// Node of a binary code tree. CreateDHT builds one bottom-up from weights, while the
        /// int-returning GoTree grows one top-down to place symbols at given code lengths; leaves
        /// carry a symbol name, inner nodes an empty name and two branches.
        /// </summary>
        class HuffTable
        {
            /// <summary>
            /// Share of this symbol among all counted symbols of its table, e.g. 3 of 10 counts
            /// gives 0.3; a merged node holds the sum of its two children, and nodes built for code
            /// lengths keep 0.
            /// </summary>
            public float percentage { get; set; }
            /// <summary>
            /// Child reached by appending "0" to this node's code, in both tree walks.
            /// </summary>
            public HuffTable lBranch { get; set; }
            /// <summary>
            /// Child reached by appending "1" to this node's code.
            /// </summary>
            public HuffTable rBranch { get; set; }
            /// <summary>
            /// Code as a string of '0' and '1' characters, parsed with Convert.ToInt32(binary, 2)
            /// when InitializeDHT orders codes of equal length.
            /// </summary>
            public string binary { get; set; }
            /// <summary>
            /// Symbol as hex text, such as "05" for DC category 5 or the placeholder "FF";
            /// InitializeDHT turns it into the table byte with Convert.ToByte(name, 16), so counted
            /// names have to be valid hex for a single byte.
            /// </summary>
            public string name { get; set; }

            /// <summary>
            /// Weighted node for CreateDHT: leaves get a name, merged nodes pass an empty one; the
            /// code stays empty until the top-down GoTree fills it.
            /// </summary>
            public HuffTable(float percentage, string name = "")
            {
                this.percentage = percentage;
                this.name = name;
                this.lBranch = null;
                this.rBranch = null;
                this.binary = String.Empty;
            }

            /// <summary>
            /// Carries a finished code so InitializeDHT can group and sort symbols by the codes
            /// CreateDHT assigned.
            /// </summary>
            public HuffTable(string name, string binary)
            {
                this.percentage = 0;
                this.name = name;
                this.lBranch = null;
                this.rBranch = null;
                this.binary = binary;
            }

            /// <summary>
            /// Blank node for the canonical walk; it gets a name only if the walk makes it a leaf.
            /// </summary>
            public HuffTable()
            {
                percentage = 0;
                name = String.Empty;
                binary = String.Empty;
                this.lBranch = null;
                this.rBranch = null;
            }


        }
        /// <summary>
        /// Picks one of four parallel sets of state (counts, code dictionary, cached per-length
        /// list); each public method switches on it to reach the matching set.
        /// </summary>
        public enum dhtType { DC_luminance, AC_luminance, DC_chrominance, AC_chrominance }
        /// <summary>
        /// Fixed AC luminance codes indexed [run, category - 1]: 16 runs by 10 categories, with
        /// category 0 handled outside the array by GetBin_Y_AC.
        /// </summary>
        static string[,] Y_table;
        /// <summary>
        /// Fixed AC chrominance codes with the same [run, category - 1] layout, read by
        /// GetBin_CbCr_AC.
        /// </summary>
        static string[,] CbCr_table;
        /// <summary>
        /// Occurrence count per AC luminance symbol, keyed by RLC_AC.ToString(); filled by Analyze
        /// and emptied by CreateDHT.
        /// </summary>
        static Dictionary<string, int> analyze_Y_AC;
        /// <summary>
        /// Same counts for AC chrominance symbols.
        /// </summary>
        static Dictionary<string, int> analyze_CbCr_AC;
        /// <summary>
        /// Occurrence count per DC luminance category; CreateDHT formats each key as "0{0:X}" to
        /// name its leaf.
        /// </summary>
        static Dictionary<int, int> analyze_Y_DC;
        /// <summary>
        /// Same counts for DC chrominance categories.
        /// </summary>
        static Dictionary<int, int> analyze_CbCr_DC;

        /// <summary>
        /// Maps symbol name to code while encoding (CreateDHT adds, CreateBinaryValues overwrites);
        /// after AssignTables the same field instead maps code to symbol name for TryTable. The
        /// three dictionaries below follow the same rule for their types.
        /// </summary>
        static Dictionary<string, string> Y_AC_table;
        static Dictionary<string, string> CbCr_AC_table;
        static Dictionary<string, string> Y_DC_table;
        static Dictionary<string, string> CbCr_DC_table;

        /// <summary>
        /// Cached symbol bytes grouped by code length: element k lists the symbols whose code is k
        /// + 1 bits long, in code order. An empty outer list means nothing is built yet and makes
        /// GetDHT and GetDHTsize build it.
        /// </summary>
        private static List<List<byte>> dht_DC_Y;
        private static List<List<byte>> dht_DC_CbCr;
        private static List<List<byte>> dht_AC_Y;
        private static List<List<byte>> dht_AC_CbCr;

        /// <summary>
        /// Creates empty state for all four types and installs the fixed AC arrays; nothing else in
        /// the class writes into those arrays.
        /// </summary>
        static DHT()
        {
            dht_AC_CbCr = new List<List<byte>>();
            dht_AC_Y = new List<List<byte>>();
            dht_DC_CbCr = new List<List<byte>>();
            dht_DC_Y = new List<List<byte>>();
            analyze_CbCr_AC = new Dictionary<string, int>();
            analyze_CbCr_DC = new Dictionary<int, int>();
            analyze_Y_AC = new Dictionary<string, int>();
            analyze_Y_DC = new Dictionary<int, int>();
            
            Y_AC_table = new Dictionary<string, string>();
            CbCr_AC_table = new Dictionary<string, string>();
            Y_DC_table = new Dictionary<string, string>();
            CbCr_DC_table = new Dictionary<string, string>();

            // Row is the zero run length, column is category minus one; e.g. [1, 0] = "1100" is
            // the code the fixed luminance list in InitializeDHT yields for symbol 0x11, the third
            // 4-bit symbol after 0x00 with "1010" and 0x04 with "1011".
            string[,] loc_Y_table =
            {
                {"00", "01", "100", "1011", "11010", "1111000", "11111000", 
                    "1111110110", "1111111110000010" , "1111111110000011"},

                {"1100", "11011", "1111001", "111110110", "11111110110", "1111111110000100"
                    , "1111111110000101", "1111111110000110", "1111111110000111", "1111111110001000"},

                {"11100", "11111001", "1111110111", "111111110100", "1111111110001001"
                    , "1111111110001010", "1111111110001011", "1111111110001100", "1111111110001101" , "1111111110001110" },

                { "111010", "111110111", "111111110101", "1111111110001111", "1111111110010000", 
                    "1111111110010001", "1111111110010010", "1111111110010011", "1111111110010100" , "1111111110010101" },

                { "111011", "1111111000", "1111111110010110" , "1111111110010111", "1111111110011000", 
                    "1111111110011001", "1111111110011010", "1111111110011011", "1111111110011100", "1111111110011101"},

                { "1111010", "11111110111", "1111111110011110", "1111111110011111" , "1111111110100000" , 
                    "1111111110100001", "1111111110100010", "1111111110100011", "1111111110100100", "1111111110100101" },

                { "1111011", "111111110110", "1111111110100110" , "1111111110100111", "1111111110101000" ,
                    "1111111110101001", "1111111110101010", "1111111110101011", "1111111110101100", "1111111110101101" },

                { "11111010", "111111110111", "1111111110101110" , "1111111110101111", "1111111110110000" ,
                    "1111111110110001", "1111111110110010", "1111111110110011", "1111111110110100", "1111111110110101"},

                { "111111000", "111111111000000", "1111111110110110" , "1111111110110111", "1111111110111000" ,
                    "1111111110111001" , "1111111110111010", "1111111110111011", "1111111110111100", "1111111110111101" },

                { "111111001", "1111111110111110" , "1111111110111111" , "1111111111000000", "1111111111000001",
                    "1111111111000010", "1111111111000011", "1111111111000100", "1111111111000101", "1111111111000110" },

                { "111111010", "1111111111000111" , "1111111111001000" , "1111111111001001" , "1111111111001010",
                    "1111111111001011", "1111111111001100", "1111111111001101", "1111111111001110", "1111111111001111" },

                { "1111111001", "1111111111010000", "1111111111010001" , "1111111111010010", "1111111111010011",
                    "1111111111010100", "1111111111010101", "1111111111010110", "1111111111010111", "1111111111011000"},

                { "1111111010", "1111111111011001" , "1111111111011010" , "1111111111011011", "1111111111011100",
                    "1111111111011101", "1111111111011110", "1111111111011111", "1111111111100000", "1111111111100001"},

                { "11111111000", "1111111111100010", "1111111111100011" , "1111111111100100" , "1111111111100101",
                    "1111111111100110" , "1111111111100111" , "1111111111101000", "1111111111101001", "1111111111101010" },

                { "1111111111101011" , "1111111111101100" , "1111111111101101", "1111111111101110" ,"1111111111101111",
                    "1111111111110000", "1111111111110001", "1111111111110010", "1111111111110011", "1111111111110100"},
                
                { "1111111111110101", "1111111111110110", "1111111111110111", "1111111111111000", "1111111111111001",
                    "1111111111111010", "1111111111111011", "1111111111111100", "1111111111111101", "1111111111111110"}

            };

            // Same layout for chrominance; e.g. [0, 0] = "01" matches symbol 0x01, the second
            // 2-bit symbol in the fixed chrominance list after 0x00 with "00".
            string[,] loc_CbCr_table = 
            {
                {"01", "100", "1010","11000", "11001", "111000", "1111000", 
                    "111110100" , "1111110110", "111111110100"},

                {"1011", "111001", "11110110" ,"111110101", "11111110110", "111111110101", "1111111110001000",
                    "1111111110001001", "1111111110001010", "1111111110001011"},

                {"11010", "11110111", "1111110111" , "111111110110", "111111111000010", "1111111110001100",
                    "1111111110001101", "1111111110001110", "1111111110001111", "1111111110010000"},

                {"11011", "11111000", "1111111000" , "111111110111", "1111111110010001", "1111111110010010" ,
                    "1111111110010011", "1111111110010100", "1111111110010101" , "1111111110010110"},

                { "111010" , "111110110", "1111111110010111" , "1111111110011000", "1111111110011001" , 
                    "1111111110011010", "1111111110011011" , "1111111110011100" , "1111111110011101", "1111111110011110" },
                
                { "111011" , "1111111001", "1111111110011111" , "1111111110100000", "1111111110100001" ,
                    "1111111110100010" , "1111111110100011", "1111111110100100" , "1111111110100101", "1111111110100110" },

                { "1111001" , "11111110111" , "1111111110100111" , "1111111110101000", "1111111110101001",
                    "1111111110101010", "1111111110101011", "1111111110101100", "1111111110101101" , "1111111110101110" },

                { "1111010", "11111111000", "1111111110101111" , "1111111110110000", "1111111110110001",
                    "1111111110110010" , "1111111110110011" , "1111111110110100", "1111111110110101", "1111111110110110" },

                { "11111001", "1111111110110111", "1111111110111000" , "1111111110111001", "1111111110111010",
                    "1111111110111011" , "1111111110111100" , "1111111110111101", "1111111110111110", "1111111110111111"} , 

                { "111110111", "1111111111000000" , "1111111111000001" , "1111111111000010" , "1111111111000011",
                    "1111111111000100" , "1111111111000101" , "1111111111000110" , "1111111111000111" , "1111111111001000" },

                { "111111000", "1111111111001001", "1111111111001010", "1111111111001011", "1111111111001100",
                    "1111111111001101" , "1111111111001110" , "1111111111001111" , "1111111111010000" , "1111111111010001"},

                { "111111001" , "1111111111010010" , "1111111111010011" , "1111111111010100", "1111111111010101",
                    "1111111111010110" , "1111111111010111", "1111111111011000" , "1111111111011001" , "1111111111011010" },

                { "111111010" , "1111111111011011" , "1111111111011100" , "1111111111011101", "1111111111011110",
                    "1111111111011111" , "1111111111100000" , "1111111111100001" , "1111111111100010" , "1111111111100011" },

                { "11111111001", "1111111111100100" , "1111111111100101" , "1111111111100110" , "1111111111100111",
                    "1111111111101000" , "1111111111101001" , "1111111111101010" , "1111111111101011" , "1111111111101100" },

                { "11111111100000" , "1111111111101101" , "1111111111101110" , "1111111111101111" , "1111111111110000",
                    "1111111111110001" , "1111111111110010" , "1111111111110011" , "1111111111110100" , "1111111111110101" },

                { "111111111000011" , "1111111111110110" , "1111111111110111" , "1111111111111000", "1111111111111001",
                    "1111111111111010" ,"1111111111111011" , "1111111111111100" , "1111111111111101" , "1111111111111110" }
            };

            Y_table = loc_Y_table;

            CbCr_table = loc_CbCr_table;
        }

        /// <summary>
        /// Returns the code for an AC luminance symbol. With optimal, the name from RLC_AC(run,
        /// category).ToString() is looked up in Y_AC_table, which has to be in its name-to-code
        /// form; an unknown symbol throws KeyNotFoundException. The codes match the per-length
        /// lists only after InitializeDHT has rewritten them canonically; after CreateDHT alone
        /// they are the raw tree codes.
        /// </summary>
        public static BinList GetBin_Y_AC(int run, int category, bool optimal)
        {
            if(optimal)
            {
                return new BinList(Y_AC_table[new RLC_AC(run, category).ToString()]);
            }

            // Category 0 has no column in Y_table (category - 1 would be -1), so end of block (0,
            // 0) and the sixteen-zero run (15, 0) that RLC emits get their own codes here.
            if (run == 0 && category == 0) return new BinList("1010");
            if (run == 15 && category == 0) return new BinList("11111111001");

            // Any other pair outside run 0–15 and category 1–10 makes the array access throw
            // IndexOutOfRangeException, which reaches the caller through the catch.
            try
            {
                return new BinList(Y_table[run, category - 1]);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Chrominance counterpart of GetBin_Y_AC, using CbCr_AC_table when optimal and CbCr_table
        /// otherwise.
        /// </summary>
        public static BinList GetBin_CbCr_AC(int run, int category, bool optimal)
        {
            if(optimal)
            {
                return new BinList(CbCr_AC_table[new RLC_AC(run, category).ToString()]);
            }

            // Category 0 is again kept out of the array: "00" for end of block and "1111111010"
            // for a run of sixteen zeros, the same codes the fixed chrominance list in
            // InitializeDHT gives 0x00 and 0xF0.
            if (run == 0 && category == 0) return new BinList("00");
            if (run == 15 && category == 0) return new BinList("1111111010");

            try
            {
                return new BinList(CbCr_table[run, category - 1]);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns the code for a DC luminance category. With optimal the key is "0" plus the
        /// category in hex, e.g. 10 gives "0A", the same form CreateDHT names DC leaves and
        /// GoTree's "{0:X2}" produces for values below 16. The fixed codes equal what the canonical
        /// walk yields for InitializeDHT's fixed list, e.g. category 6, alone at length 4 after
        /// 0x05 took "110", gets "1110".
        /// </summary>
        public static BinList GetBin_Y_DC(int category, bool optimal)
        {
            if(optimal)
            {
                return new BinList(Y_DC_table[string.Format("0{0:X}", category)]);
            }

            switch(category)
            {
                case 0:
                    {
                        return new BinList("00");
                    }
                case 1:
                    {
                        return new BinList("010");
                    }
                case 2:
                    {
                        return new BinList("011");
                    }
                case 3:
                    {
                        return new BinList("100");
                    }
                case 4:
                    {
                        return new BinList("101");
                    }
                case 5:
                    {
                        return new BinList("110");
                    }
                case 6:
                    {
                        return new BinList("1110");
                    }
                case 7:
                    {
                        return new BinList("11110");
                    }
                case 8:
                    {
                        return new BinList("111110");
                    }
                case 9:
                    {
                        return new BinList("1111110");
                    }
                case 10:
                    {
                        return new BinList("11111110");
                    }
                case 11:
                    {
                        return new BinList("111111110");
                    }
                // Categories outside 0–11 have no fixed code and throw.
                default:
                    {
                        throw new System.IndexOutOfRangeException();
                    }

            }
        }

        /// <summary>
        /// Chrominance counterpart of GetBin_Y_DC; here categories 0, 1 and 2 share length 2 and
        /// get "00", "01" and "10", then each later category adds one bit.
        /// </summary>
        public static BinList GetBin_CbCr_DC(int category, bool optimal)
        {
            if(optimal)
            {
                return new BinList(CbCr_DC_table[string.Format("0{0:X}", category)]);
            }

            switch (category)
            {
                case 0:
                    {
                        return new BinList("00");
                    }
                case 1:
                    {
                        return new BinList("01");
                    }
                case 2:
                    {
                        return new BinList("10");
                    }
                case 3:
                    {
                        return new BinList("110");
                    }
                case 4:
                    {
                        return new BinList("1110");
                    }
                case 5:
                    {
                        return new BinList("11110");
                    }
                case 6:
                    {
                        return new BinList("111110");
                    }
                case 7:
                    {
                        return new BinList("1111110");
                    }
                case 8:
                    {
                        return new BinList("11111110");
                    }
                case 9:
                    {
                        return new BinList("111111110");
                    }
                case 10:
                    {
                        return new BinList("1111111110");
                    }
                case 11:
                    {
                        return new BinList("11111111110");
                    }
                default:
                    {
                        throw new System.IndexOutOfRangeException();
                    }

            }
        }

        /// <summary>
        /// Builds and caches the per-length list for the type if none is cached, and reports the
        /// number of symbol bytes in it, the sum of all list counts; e.g. the fixed DC luminance
        /// list holds 1 + 5 + 6 × 1 = 12 symbols. The optimal flag only matters for that build.
        /// </summary>
        public static int GetDHTsize(dhtType type, bool optimal)
        {
            int size = 0;
            // Replaced by the cached list in the switch; a value outside the four enum members
            // leaves this empty list, and the second switch then matches nothing, giving 0.
            List<List<byte>> current = new List<List<byte>>();

            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        current = dht_DC_Y;
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        current = dht_DC_CbCr;
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        current = dht_AC_Y;
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        current = dht_AC_CbCr;
                        break;
                    }
            }

            // An empty cached list means not yet built since the last Clear; the new list is
            // stored back into the field so later GetDHT calls reuse it.
            if (current.Count == 0)
            {
                switch (type)
                {
                    case dhtType.DC_luminance:
                        {
                            dht_DC_Y = InitializeDHT(type, optimal);
                            foreach (List<byte> list in dht_DC_Y)
                            {
                                size += list.Count;
                            }
                            break;
                        }
                    case dhtType.DC_chrominance:
                        {
                            dht_DC_CbCr = InitializeDHT(type, optimal);
                            foreach (List<byte> list in dht_DC_CbCr)
                            {
                                size += list.Count;
                            }
                            break;
                        }
                    case dhtType.AC_luminance:
                        {
                            dht_AC_Y = InitializeDHT(type, optimal);
                            foreach (List<byte> list in dht_AC_Y)
                            {
                                size += list.Count;
                            }
                            break;
                        }
                    case dhtType.AC_chrominance:
                        {
                            dht_AC_CbCr = InitializeDHT(type, optimal);
                            foreach (List<byte> list in dht_AC_CbCr)
                            {
                                size += list.Count;
                            }
                            break;
                        }
                }
            }

            return size;
        }

        /// <summary>
        /// Builds the symbol lists for one table type: 11 length slots for DC and 16 for AC, slot k
        /// holding the symbols whose code has k + 1 bits. Optimal builds regroup the codes
        /// CreateDHT stored and then rewrite them canonically; fixed builds fill hard-coded lists.
        /// The result is returned, not cached; GetDHT and GetDHTsize store it.
        /// </summary>
        public static List<List<byte>> InitializeDHT(dhtType type, bool optimal)
        {
            List<List<byte>> dht = new List<List<byte>>();

            if(optimal)
            {
                #region TableByLength
                // dictionary name - value length
                Dictionary<int, List<HuffTable>> tableByLength = new Dictionary<int, List<HuffTable>>();

                // Each case sizes the slot list and groups the type's name-to-code entries by code
                // length, e.g. 00 "0", 01 "10", FF "110" and 02 "111" give groups 1, 2 and 3, with
                // two entries in group 3.
                switch(type)
                {
                    case dhtType.DC_luminance:
                        {
                            // Eleven slots allow DC codes of up to 11 bits; a longer tree code has
                            // no slot, and indexing dht with it in the loop that fills the slots
                            // throws ArgumentOutOfRangeException.
                            for(int i = 0 ; i < 11 ; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            // All entries of this type's dictionary are grouped, so it has to hold
                            // only name-to-code pairs from CreateDHT, including the "FF"
                            // placeholder.
                            foreach (KeyValuePair<string, string> pair in Y_DC_table)
                            {
                                if(tableByLength.ContainsKey(pair.Value.Length))
                                {
                                    tableByLength[pair.Value.Length].Add(new HuffTable(pair.Key, pair.Value));
                                    continue;
                                }

                                List<HuffTable> list = new List<HuffTable>();
                                list.Add(new HuffTable(pair.Key, pair.Value));
                                tableByLength.Add(pair.Value.Length, list);
                            }

                            break;
                        }
                    case dhtType.DC_chrominance:
                        {
                            for (int i = 0; i < 11; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            foreach (KeyValuePair<string, string> pair in CbCr_DC_table)
                            {
                                if (tableByLength.ContainsKey(pair.Value.Length))
                                {
                                    tableByLength[pair.Value.Length].Add(new HuffTable(pair.Key, pair.Value));
                                    continue;
                                }

                                List<HuffTable> list = new List<HuffTable>();
                                list.Add(new HuffTable(pair.Key, pair.Value));
                                tableByLength.Add(pair.Value.Length, list);
                            }

                            break;
                        }
                    case dhtType.AC_luminance:
                        {
                            // Sixteen slots cap AC codes at 16 bits.
                            for(int i = 0 ; i < 16 ; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            foreach(KeyValuePair<string, string> pair in Y_AC_table)
                            {
                                if (tableByLength.ContainsKey(pair.Value.Length))
                                {
                                    tableByLength[pair.Value.Length].Add(new HuffTable(pair.Key, pair.Value));
                                    continue;
                                }

                                List<HuffTable> list = new List<HuffTable>();
                                list.Add(new HuffTable(pair.Key, pair.Value));
                                tableByLength.Add(pair.Value.Length, list);
                            }

                            break;
                        }
                    case dhtType.AC_chrominance:
                        {
                            for (int i = 0; i < 16; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            foreach (KeyValuePair<string, string> pair in CbCr_AC_table)
                            {
                                if (tableByLength.ContainsKey(pair.Value.Length))
                                {
                                    tableByLength[pair.Value.Length].Add(new HuffTable(pair.Key, pair.Value));
                                    continue;
                                }

                                List<HuffTable> list = new List<HuffTable>();
                                list.Add(new HuffTable(pair.Key, pair.Value));
                                tableByLength.Add(pair.Value.Length, list);
                            }
                            break;
                        }
                    default:
                        {
                            throw new IndexOutOfRangeException("Wrong type");
                        }
                }
                #endregion

                // Length groups are independent: each fills its own slot, so the dictionary's
                // enumeration order does not matter.
                foreach(KeyValuePair<int, List<HuffTable>> key in tableByLength)
                {
                    // Orders a group by code value; for codes of one length this is the same as
                    // left-to-right position in the tree.
                    key.Value.Sort((HuffTable x, HuffTable y) => Convert.ToInt32(x.binary, 2).CompareTo(Convert.ToInt32(y.binary, 2)));

                    // "FF" is the placeholder leaf CreateDHT adds with the lowest weight; it has
                    // to leave the table without disturbing the order of the rest of its group.
                    int ffIndex = key.Value.FindIndex(item => item.name == "FF");

                    if (ffIndex >= 0)
                    {
                        // Hands "FF" the numerically largest code of its length by swapping with
                        // the current last entry; e.g. group [FF "110", 02 "111"] becomes FF "111"
                        // and 02 "110".
                        if(key.Value.Count > 1 && ffIndex != key.Value.Count - 1)
                        {
                            string binary = key.Value[ffIndex].binary;
                            key.Value[ffIndex].binary = key.Value[key.Value.Count - 1].binary;
                            key.Value[key.Value.Count - 1].binary = binary;
                        }

                        // After the swap "FF" holds the largest code, so this sort places it last
                        // for the removal below.
                        key.Value.Sort((HuffTable x, HuffTable y) => Convert.ToInt32(x.binary, 2).CompareTo(Convert.ToInt32(y.binary, 2)));

                        // Dropping "FF" keeps it out of the returned lists, so the canonical walk
                        // assigns codes only to the remaining symbols. If "FF" was alone in its
                        // group the group becomes empty and its length gets no symbol.
                        key.Value.RemoveAt(key.Value.Count - 1);
                    }

                    // Converts each hex name to its byte in code order, so the canonical walk
                    // hands out codes in that same order; key.Key - 1 turns a length into its
                    // slot.
                    for (int i = 0 ; i < key.Value.Count ; i++)
                    {
                        dht[key.Key - 1].Add(Convert.ToByte(key.Value[i].name, 16));
                    }
                }

                // Rewrites each remaining symbol's code in the dictionary to the canonical code
                // for its length and position. Continuing the example, the lists [00], [01], [02]
                // give 00 "0", 01 "10" and 02 "110", and "111" goes unused.
                CreateBinaryValues(dht, type);

                // CreateBinaryValues never saw "FF" once it left the lists, so its tree code is
                // still in the dictionary and is removed here.
                switch(type)
                {
                    case dhtType.DC_luminance:
                        {
                            Y_DC_table.Remove("FF");
                            break;
                        }
                    case dhtType.AC_luminance:
                        {
                            Y_AC_table.Remove("FF");
                            break;
                        }
                    case dhtType.DC_chrominance:
                        {
                            CbCr_DC_table.Remove("FF");
                            break;
                        }
                    case dhtType.AC_chrominance:
                        {
                            CbCr_AC_table.Remove("FF");
                            break;
                        }
                }
            }

            else
            {
                // Fixed lists: in DC tables each byte is a category; in AC tables the high nibble
                // is the zero run and the low nibble the category, e.g. 0x11 is run 1, category 1.
                // No codes are written to the dictionaries on this path.
                switch(type)
                {
                    case dhtType.DC_luminance:
                        {
                            for (int i = 0; i < 11; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            // Slot 1 holds category 0 at 2 bits, slot 2 categories 1–5 at 3 bits,
                            // then one category per length up to 0x0B at 9 bits; GetBin_Y_DC
                            // returns exactly these canonical codes.
                            dht[1].Add(0x00);
                            dht[2].Add(0x01);
                            dht[2].Add(0x02);
                            dht[2].Add(0x03);
                            dht[2].Add(0x04);
                            dht[2].Add(0x05);
                            dht[3].Add(0x06);
                            dht[4].Add(0x07);
                            dht[5].Add(0x08);
                            dht[6].Add(0x09);
                            dht[7].Add(0x0A);
                            dht[8].Add(0x0B);

                            break;
                        }
                    case dhtType.DC_chrominance:
                        {
                            for (int i = 0; i < 11; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            // Categories 0–2 take 2 bits, then each category one more bit up to
                            // 0x0B at 11 bits, matching GetBin_CbCr_DC.
                            dht[1].Add(0x00);
                            dht[1].Add(0x01);
                            dht[1].Add(0x02);
                            dht[2].Add(0x03);
                            dht[3].Add(0x04);
                            dht[4].Add(0x05);
                            dht[5].Add(0x06);
                            dht[6].Add(0x07);
                            dht[7].Add(0x08);
                            dht[8].Add(0x09);
                            dht[9].Add(0x0A);
                            dht[10].Add(0x0B);

                            break;
                        }
                    // 0x00 (end of block) sits with 0x04 and 0x11 at 4 bits and gets "1010"; 0xF0
                    // (run of sixteen zeros) is last of the 11-bit slot and gets "11111111001",
                    // the two codes GetBin_Y_AC special-cases.
                    case dhtType.AC_luminance:
                        {
                            for (int i = 0; i < 16; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            dht[1].Add(0x01);
                            dht[1].Add(0x02);
                            dht[2].Add(0x03);
                            dht[3].Add(0x00);
                            dht[3].Add(0x04);
                            dht[3].Add(0x11);
                            dht[4].Add(0x05);
                            dht[4].Add(0x12);
                            dht[4].Add(0x21);
                            dht[5].Add(0x31);
                            dht[5].Add(0x41);
                            dht[6].Add(0x06);
                            dht[6].Add(0x13);
                            dht[6].Add(0x51);
                            dht[6].Add(0x61);
                            dht[7].Add(0x07);
                            dht[7].Add(0x22);
                            dht[7].Add(0x71);
                            dht[8].Add(0x14);
                            dht[8].Add(0x32);
                            dht[8].Add(0x81);
                            dht[8].Add(0x91);
                            dht[8].Add(0xA1);
                            dht[9].Add(0x08);
                            dht[9].Add(0x23);
                            dht[9].Add(0x42);
                            dht[9].Add(0xB1);
                            dht[9].Add(0xC1);
                            dht[10].Add(0x15);
                            dht[10].Add(0x52);
                            dht[10].Add(0xD1);
                            dht[10].Add(0xF0);
                            dht[11].Add(0x24);
                            dht[11].Add(0x33);
                            dht[11].Add(0x62);
                            dht[11].Add(0x72);
                            // Lengths 13 and 14 are empty; 0x82 is the only 15-bit symbol and
                            // every symbol after it takes 16 bits.
                            dht[14].Add(0x82);
                            dht[15].Add(0x09);
                            dht[15].Add(0x0A);
                            dht[15].Add(0x16);
                            dht[15].Add(0x17);
                            dht[15].Add(0x18);
                            dht[15].Add(0x19);
                            dht[15].Add(0x1A);
                            dht[15].Add(0x25);
                            dht[15].Add(0x26);
                            dht[15].Add(0x27);
                            dht[15].Add(0x28);
                            dht[15].Add(0x29);
                            dht[15].Add(0x2A);
                            dht[15].Add(0x34);
                            dht[15].Add(0x35);
                            dht[15].Add(0x36);
                            dht[15].Add(0x37);
                            dht[15].Add(0x38);
                            dht[15].Add(0x39);
                            dht[15].Add(0x3A);
                            dht[15].Add(0x43);
                            dht[15].Add(0x44);
                            dht[15].Add(0x45);
                            dht[15].Add(0x46);
                            dht[15].Add(0x47);
                            dht[15].Add(0x48);
                            dht[15].Add(0x49);
                            dht[15].Add(0x4A);
                            dht[15].Add(0x53);
                            dht[15].Add(0x54);
                            dht[15].Add(0x55);
                            dht[15].Add(0x56);
                            dht[15].Add(0x57);
                            dht[15].Add(0x58);
                            dht[15].Add(0x59);
                            dht[15].Add(0x5A);
                            dht[15].Add(0x63);
                            dht[15].Add(0x64);
                            dht[15].Add(0x65);
                            dht[15].Add(0x66);
                            dht[15].Add(0x67);
                            dht[15].Add(0x68);
                            dht[15].Add(0x69);
                            dht[15].Add(0x6A);
                            dht[15].Add(0x73);
                            dht[15].Add(0x74);
                            dht[15].Add(0x75);
                            dht[15].Add(0x76);
                            dht[15].Add(0x77);
                            dht[15].Add(0x78);
                            dht[15].Add(0x79);
                            dht[15].Add(0x7A);
                            dht[15].Add(0x83);
                            dht[15].Add(0x84);
                            dht[15].Add(0x85);
                            dht[15].Add(0x86);
                            dht[15].Add(0x87);
                            dht[15].Add(0x88);
                            dht[15].Add(0x89);
                            dht[15].Add(0x8A);
                            dht[15].Add(0x92);
                            dht[15].Add(0x93);
                            dht[15].Add(0x94);
                            dht[15].Add(0x95);
                            dht[15].Add(0x96);
                            dht[15].Add(0x97);
                            dht[15].Add(0x98);
                            dht[15].Add(0x99);
                            dht[15].Add(0x9A);
                            dht[15].Add(0xA2);
                            dht[15].Add(0xA3);
                            dht[15].Add(0xA4);
                            dht[15].Add(0xA5);
                            dht[15].Add(0xA6);
                            dht[15].Add(0xA7);
                            dht[15].Add(0xA8);
                            dht[15].Add(0xA9);
                            dht[15].Add(0xAA);
                            dht[15].Add(0xB2);
                            dht[15].Add(0xB3);
                            dht[15].Add(0xB4);
                            dht[15].Add(0xB5);
                            dht[15].Add(0xB6);
                            dht[15].Add(0xB7);
                            dht[15].Add(0xB8);
                            dht[15].Add(0xB9);
                            dht[15].Add(0xBA);
                            dht[15].Add(0xC2);
                            dht[15].Add(0xC3);
                            dht[15].Add(0xC4);
                            dht[15].Add(0xC5);
                            dht[15].Add(0xC6);
                            dht[15].Add(0xC7);
                            dht[15].Add(0xC8);
                            dht[15].Add(0xC9);
                            dht[15].Add(0xCA);
                            dht[15].Add(0xD2);
                            dht[15].Add(0xD3);
                            dht[15].Add(0xD4);
                            dht[15].Add(0xD5);
                            dht[15].Add(0xD6);
                            dht[15].Add(0xD7);
                            dht[15].Add(0xD8);
                            dht[15].Add(0xD9);
                            dht[15].Add(0xDA);
                            dht[15].Add(0xE1);
                            dht[15].Add(0xE2);
                            dht[15].Add(0xE3);
                            dht[15].Add(0xE4);
                            dht[15].Add(0xE5);
                            dht[15].Add(0xE6);
                            dht[15].Add(0xE7);
                            dht[15].Add(0xE8);
                            dht[15].Add(0xE9);
                            dht[15].Add(0xEA);
                            dht[15].Add(0xF1);
                            dht[15].Add(0xF2);
                            dht[15].Add(0xF3);
                            dht[15].Add(0xF4);
                            dht[15].Add(0xF5);
                            dht[15].Add(0xF6);
                            dht[15].Add(0xF7);
                            dht[15].Add(0xF8);
                            dht[15].Add(0xF9);
                            dht[15].Add(0xFA);

                            break;
                        }
                    case dhtType.AC_chrominance:
                        {
                            for (int i = 0; i < 16; i++)
                            {
                                dht.Add(new List<byte>());
                            }

                            // 0x00 and 0x01 are the two 2-bit symbols, giving end of block "00";
                            // 0xF0 closes the 10-bit slot with "1111111010", the codes
                            // GetBin_CbCr_AC special-cases.
                            dht[1].Add(0x00);
                            dht[1].Add(0x01);
                            dht[2].Add(0x02);
                            dht[3].Add(0x03);
                            dht[3].Add(0x11);
                            dht[4].Add(0x04);
                            dht[4].Add(0x05);
                            dht[4].Add(0x21);
                            dht[4].Add(0x31);
                            dht[5].Add(0x06);
                            dht[5].Add(0x12);
                            dht[5].Add(0x41);
                            dht[5].Add(0x51);
                            dht[6].Add(0x07);
                            dht[6].Add(0x61);
                            dht[6].Add(0x71);
                            dht[7].Add(0x13);
                            dht[7].Add(0x22);
                            dht[7].Add(0x32);
                            dht[7].Add(0x81);
                            dht[8].Add(0x08);
                            dht[8].Add(0x14);
                            dht[8].Add(0x42);
                            dht[8].Add(0x91);
                            dht[8].Add(0xA1);
                            dht[8].Add(0xB1);
                            dht[8].Add(0xC1);
                            dht[9].Add(0x09);
                            dht[9].Add(0x23);
                            dht[9].Add(0x33);
                            dht[9].Add(0x52);
                            dht[9].Add(0xF0);
                            dht[10].Add(0x15);
                            dht[10].Add(0x62);
                            dht[10].Add(0x72);
                            dht[10].Add(0xD1);
                            dht[11].Add(0x0A);
                            dht[11].Add(0x16);
                            dht[11].Add(0x24);
                            dht[11].Add(0x34);
                            dht[13].Add(0xE1);
                            dht[14].Add(0x25);
                            dht[14].Add(0xF1);
                            dht[15].Add(0x17);
                            dht[15].Add(0x18);
                            dht[15].Add(0x19);
                            dht[15].Add(0x1A);
                            dht[15].Add(0x26);
                            dht[15].Add(0x27);
                            dht[15].Add(0x28);
                            dht[15].Add(0x29);
                            dht[15].Add(0x2A);
                            dht[15].Add(0x35);
                            dht[15].Add(0x36);
                            dht[15].Add(0x37);
                            dht[15].Add(0x38);
                            dht[15].Add(0x39);
                            dht[15].Add(0x3A);
                            dht[15].Add(0x43);
                            dht[15].Add(0x44);
                            dht[15].Add(0x45);
                            dht[15].Add(0x46);
                            dht[15].Add(0x47);
                            dht[15].Add(0x48);
                            dht[15].Add(0x49);
                            dht[15].Add(0x4A);
                            dht[15].Add(0x53);
                            dht[15].Add(0x54);
                            dht[15].Add(0x55);
                            dht[15].Add(0x56);
                            dht[15].Add(0x57);
                            dht[15].Add(0x58);
                            dht[15].Add(0x59);
                            dht[15].Add(0x5A);
                            dht[15].Add(0x63);
                            dht[15].Add(0x64);
                            dht[15].Add(0x65);
                            dht[15].Add(0x66);
                            dht[15].Add(0x67);
                            dht[15].Add(0x68);
                            dht[15].Add(0x69);
                            dht[15].Add(0x6A);
                            dht[15].Add(0x73);
                            dht[15].Add(0x74);
                            dht[15].Add(0x75);
                            dht[15].Add(0x76);
                            dht[15].Add(0x77);
                            dht[15].Add(0x78);
                            dht[15].Add(0x79);
                            dht[15].Add(0x7A);
                            dht[15].Add(0x82);
                            dht[15].Add(0x83);
                            dht[15].Add(0x84);
                            dht[15].Add(0x85);
                            dht[15].Add(0x86);
                            dht[15].Add(0x87);
                            dht[15].Add(0x88);
                            dht[15].Add(0x89);
                            dht[15].Add(0x8A);
                            dht[15].Add(0x92);
                            dht[15].Add(0x93);
                            dht[15].Add(0x94);
                            dht[15].Add(0x95);
                            dht[15].Add(0x96);
                            dht[15].Add(0x97);
                            dht[15].Add(0x98);
                            dht[15].Add(0x99);
                            dht[15].Add(0x9A);
                            dht[15].Add(0xA2);
                            dht[15].Add(0xA3);
                            dht[15].Add(0xA4);
                            dht[15].Add(0xA5);
                            dht[15].Add(0xA6);
                            dht[15].Add(0xA7);
                            dht[15].Add(0xA8);
                            dht[15].Add(0xA9);
                            dht[15].Add(0xAA);
                            dht[15].Add(0xB2);
                            dht[15].Add(0xB3);
                            dht[15].Add(0xB4);
                            dht[15].Add(0xB5);
                            dht[15].Add(0xB6);
                            dht[15].Add(0xB7);
                            dht[15].Add(0xB8);
                            dht[15].Add(0xB9);
                            dht[15].Add(0xBA);
                            dht[15].Add(0xC2);
                            dht[15].Add(0xC3);
                            dht[15].Add(0xC4);
                            dht[15].Add(0xC5);
                            dht[15].Add(0xC6);
                            dht[15].Add(0xC7);
                            dht[15].Add(0xC8);
                            dht[15].Add(0xC9);
                            dht[15].Add(0xCA);
                            dht[15].Add(0xD2);
                            dht[15].Add(0xD3);
                            dht[15].Add(0xD4);
                            dht[15].Add(0xD5);
                            dht[15].Add(0xD6);
                            dht[15].Add(0xD7);
                            dht[15].Add(0xD8);
                            dht[15].Add(0xD9);
                            dht[15].Add(0xDA);
                            dht[15].Add(0xE2);
                            dht[15].Add(0xE3);
                            dht[15].Add(0xE4);
                            dht[15].Add(0xE5);
                            dht[15].Add(0xE6);
                            dht[15].Add(0xE7);
                            dht[15].Add(0xE8);
                            dht[15].Add(0xE9);
                            dht[15].Add(0xEA);
                            dht[15].Add(0xF2);
                            dht[15].Add(0xF3);
                            dht[15].Add(0xF4);
                            dht[15].Add(0xF5);
                            dht[15].Add(0xF6);
                            dht[15].Add(0xF7);
                            dht[15].Add(0xF8);
                            dht[15].Add(0xF9);
                            dht[15].Add(0xFA);

                            break;
                        }
                    default:
                        {
                            throw new IndexOutOfRangeException("Wrong type");
                        }
                }
            }

            return dht;
        }

        /// <summary>
        /// Counts all symbols across lengths so the walk knows when every one has a code; fill
        /// starts at zero per length and records how many symbols of that length are placed. The
        /// type picks the dictionary the codes are written into.
        /// </summary>
        private static void CreateBinaryValues(List<List<byte>> ht, dhtType type)
        {
            List<HuffTable> tree = new List<HuffTable>();                                       // tree
            List<int> fill = new List<int>(new int[ht.Count]);                                  // binary length count

            // count length
            int count = 0;
            foreach (List<byte> list in ht)
            {
                count += list.Count;
            }

            // The walk starts at a fresh root with an empty code at depth 0.
            GoTree(new HuffTable(), ht, type, fill, count);
        }

        /// <summary>
        /// Assigns canonical codes by growing a tree depth-first, left before right: a node at
        /// depth d becomes a leaf for the next unplaced symbol of length d if slot d - 1 still has
        /// one, otherwise it splits into "0" and "1" children. Codes of one length run
        /// consecutively in list order, and each longer length continues after the last shorter
        /// code with a bit appended; e.g. fixed DC luminance gives "00", then "010" to "110", then
        /// "1110". Returns the running count of placed symbols so sibling calls carry it on.
        /// </summary>
        private static int GoTree(HuffTable ht, List<List<byte>> table, dhtType type, List<int> fill, int maxCounter, int counter = 0, int level = 0)
        {
            bool end = false;                           // end found
            // Depth 0 is the root, which never carries a symbol, so l is -1 there.
            int l = level - 1;                          // current level

            if (l >= 0)                                 // begin
            {
                // Slot l still has unplaced symbols, so this node becomes the code of the next
                // one.
                if (fill[l] < table[l].Count)           // end of codition
                {
                    // Two uppercase hex digits, e.g. 0x0A becomes "0A", matching the "0{0:X}" DC
                    // names for categories below 16 and the hex names InitializeDHT parsed.
                    ht.name = string.Format("{0:X2}", table[l][fill[l]]);

                    // The indexer overwrites earlier entries, which replaces the tree codes
                    // CreateDHT stored with canonical ones.
                    switch (type)
                    {
                        case dhtType.DC_luminance:
                            {
                                Y_DC_table[ht.name] = ht.binary;
                                break;
                            }
                        case dhtType.DC_chrominance:
                            {
                                CbCr_DC_table[ht.name] = ht.binary;
                                break;
                            }
                        case dhtType.AC_luminance:
                            {
                                Y_AC_table[ht.name] = ht.binary;
                                break;
                            }
                        case dhtType.AC_chrominance:
                            {
                                CbCr_AC_table[ht.name] = ht.binary;
                                break;
                            }
                    }

                    fill[l]++;
                    counter++;
                    end = true;
                }
            }

            // A leaf gets no children, so the walk does not descend below a placed symbol; this
            // keeps the code set prefix-free.
            if (end)
            {
                ht.lBranch = null;
                ht.rBranch = null;
            }
            else
            {
                // Once every symbol is placed the walk stops; otherwise it would keep splitting
                // empty branches past the longest length, where the per-length lists run out and
                // indexing throws ArgumentOutOfRangeException.
                if (counter >= maxCounter)
                {
                    return counter;
                }

                ht.lBranch = new HuffTable();  // lBranch
                ht.lBranch.binary = ht.binary + "0";
                counter = GoTree(ht.lBranch, table, type, fill, maxCounter, counter, level + 1);

                // Checked again between the branches so the right subtree is not started after the
                // left one placed the last symbol.
                if (counter >= maxCounter)
                {
                    return counter;
                }

                ht.rBranch = new HuffTable();  // rBranch
                ht.rBranch.binary = ht.binary + "1";
                counter = GoTree(ht.rBranch, table, type, fill, maxCounter, counter, level + 1);
            }

            return counter;
        }

        /// <summary>
        /// Returns the cached list for the type, building it with InitializeDHT when empty; the
        /// optimal flag is used only for that build, so changing it later has no effect until
        /// Clear. The returned list is the cached field itself, so changes made by the caller reach
        /// later callers.
        /// </summary>
        public static List<List<byte>> GetDHT(dhtType type, bool optimal)
        {
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        if (dht_DC_Y.Count == 0) dht_DC_Y = InitializeDHT(type, optimal);
                        return dht_DC_Y;
                    }
                case dhtType.DC_chrominance:
                    {
                        if (dht_DC_CbCr.Count == 0) dht_DC_CbCr = InitializeDHT(type, optimal);
                        return dht_DC_CbCr;
                    }
                case dhtType.AC_luminance:
                    {
                        if (dht_AC_Y.Count == 0) dht_AC_Y = InitializeDHT(type, optimal);
                        return dht_AC_Y;
                    }
                case dhtType.AC_chrominance:
                    {
                        if (dht_AC_CbCr.Count == 0) dht_AC_CbCr = InitializeDHT(type, optimal);
                        return dht_AC_CbCr;
                    }
                default:
                    {
                        throw new IndexOutOfRangeException("Wrong type");
                    }
            }
        }

        /// <summary>
        /// Turns the counts from Analyze into Huffman codes for one type and adds them to its
        /// name-to-code dictionary, then empties the counts. It has to run after Analyze and before
        /// InitializeDHT for an optimal table. Example: DC counts 0:5, 1:3, 2:2 give weights 0.5,
        /// 0.3, 0.2, the placeholder "FF" gets 0.125, and the tree yields "00" → "0", "01" → "10",
        /// "FF" → "110", "02" → "111".
        /// </summary>
        public static void CreateDHT(dhtType type)
        {
            // add all elements in list
            List<HuffTable> huffmanTable = new List<HuffTable>();
            // sorted huffman table
            List<HuffTable> tableList = new List<HuffTable>();

            //dictionary consists only key categories => count length category
            Dictionary<int, List<string>> unSorted = new Dictionary<int, List<string>>();

            // Total count over the type's symbols; each weight below is a count divided by it.
            int sum = 0;
            switch(type)
            {
                case dhtType.DC_luminance:
                    {
                        foreach(KeyValuePair<int, int> pair in analyze_Y_DC)
                        {
                            sum += pair.Value;
                        }
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        foreach (KeyValuePair<int, int> pair in analyze_CbCr_DC)
                        {
                            sum += pair.Value;
                        }
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        foreach (KeyValuePair<string, int> pair in analyze_Y_AC)
                        {
                            sum += pair.Value;
                        }
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        foreach (KeyValuePair<string, int> pair in analyze_CbCr_AC)
                        {
                            sum += pair.Value;
                        }
                        break;
                    }
            }

            // calculate percentage
            float minPercentage = float.MaxValue;
            // Computes each symbol's weight and tracks the smallest one for the placeholder.
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        foreach (KeyValuePair<int, int> pair in analyze_Y_DC)
                        {
                            float percentage = (float)pair.Value / sum;      // counter / allsum 

                            if (percentage < minPercentage)
                            {
                                minPercentage = percentage;
                            }

                            // DC leaves are named "0" plus the category in hex, e.g. 11 → "0B";
                            // this is the key GetBin_Y_DC looks up.
                            huffmanTable.Add(new HuffTable(percentage, string.Format("0{0:X}", pair.Key)));
                        }
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        foreach (KeyValuePair<int, int> pair in analyze_CbCr_DC)
                        {
                            float percentage = (float)pair.Value / sum;      // counter / allsum 

                            if (percentage < minPercentage)
                            {
                                minPercentage = percentage;
                            }

                            huffmanTable.Add(new HuffTable(percentage, string.Format("0{0:X}", pair.Key)));
                        }
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        foreach (KeyValuePair<string, int> pair in analyze_Y_AC)
                        {
                            float percentage = (float)pair.Value / sum;      // counter / allsum 

                            if (percentage < minPercentage)
                            {
                                minPercentage = percentage;
                            }

                            // AC leaves keep the RLC_AC.ToString() key from Analyze, the same text
                            // GetBin_Y_AC builds for its lookup.
                            huffmanTable.Add(new HuffTable(percentage, pair.Key));
                        }
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        foreach (KeyValuePair<string, int> pair in analyze_CbCr_AC)
                        {
                            float percentage = (float)pair.Value / sum;      // counter / allsum 

                            if (percentage < minPercentage)
                            {
                                minPercentage = percentage;
                            }

                            huffmanTable.Add(new HuffTable(percentage, pair.Key));
                        }
                        break;
                    }
            }

            // maximum percentage => for simplyfing add this value...
            float maxPercentage = 0.5f;

            // in while condition is minPercentage max value 0.5f
            while (minPercentage <= maxPercentage)
            {
                // Halves from 0.5 until it drops strictly below the smallest weight, so "FF"
                // becomes the lightest leaf; e.g. smallest 0.2: 0.5 → 0.25 → 0.125, which stops
                // since 0.2 > 0.125. With no counted symbols the smallest stays float.MaxValue,
                // the loop is skipped and "FF" gets 0.5.
                maxPercentage /= 2;
            }

            // The placeholder "FF" is the rarest leaf, so it takes the all-ones code that
            // InitializeDHT keeps out of the written table.
            huffmanTable.Add(new HuffTable(maxPercentage, "FF"));

            // Heaviest first, so the two lightest sit at the end; List.Sort is not stable, so
            // equal weights can come out in either order.
            huffmanTable.Sort((HuffTable x, HuffTable y) => y.percentage.CompareTo(x.percentage));

            // tableList is consumed by the merging; huffmanTable keeps the leaves so their
            // finished codes can be read afterward.
            foreach (HuffTable ht in huffmanTable)
            {
                tableList.Add(ht);
            }

            // With a single leaf there is nothing to merge and the tree walk would leave its code
            // empty, so it gets "0"; this is the case with no counted symbols, where "FF" is the
            // only leaf.
            if (tableList.Count == 1)
            {
                tableList[0].binary = "0";
            }

            // Merges the two lightest nodes until one root remains; in the example "FF" 0.125 and
            // "02" 0.2 form 0.325, then "01" 0.3 with that node forms 0.625, then "00" 0.5 with it
            // forms the root.
            while (tableList.Count != 1)
            {
                int lastIndex = tableList.Count - 1;
                HuffTable ht = new HuffTable(tableList[lastIndex].percentage + tableList[lastIndex - 1].percentage, "");
                // The lighter node goes on the "0" side and the heavier on the "1" side.
                ht.lBranch = tableList[lastIndex];
                ht.rBranch = tableList[lastIndex - 1];
                // Removing the higher index first keeps lastIndex - 1 pointing at the second node.
                tableList.RemoveAt(lastIndex);
                tableList.RemoveAt(lastIndex - 1);
                tableList.Add(ht);
                // Re-sorting puts the merged node in weight order so the next pass again takes the
                // two lightest from the end.
                tableList.Sort((HuffTable x, HuffTable y) => y.percentage.CompareTo(x.percentage));
            }

            // Fills codes from the root downward; the leaves held in huffmanTable are the same
            // objects, so they now carry their codes.
            GoTree(tableList[0]);

            // add to correct table
            foreach (HuffTable ht in huffmanTable)
            {
                switch (type)
                {
                    case dhtType.DC_luminance:
                        {
                            // Add throws ArgumentException for a name already present, so a second
                            // CreateDHT for the same type before Clear fails on its first repeated
                            // name.
                            Y_DC_table.Add(ht.name, ht.binary);
                            break;
                        }
                    case dhtType.DC_chrominance:
                        {
                            CbCr_DC_table.Add(ht.name, ht.binary);
                            break;
                        }
                    case dhtType.AC_luminance:
                        {
                            Y_AC_table.Add(ht.name, ht.binary);
                            break;
                        }
                    case dhtType.AC_chrominance:
                        {
                            CbCr_AC_table.Add(ht.name, ht.binary);
                            break;
                        }
                }
            }

            // Emptying the counts makes the next Analyze for this type start from zero.
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        analyze_Y_DC.Clear();
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        analyze_CbCr_DC.Clear();
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        analyze_Y_AC.Clear();
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        analyze_CbCr_AC.Clear();
                        break;
                    }
            }
        }

        /// <summary>
        /// Adds symbol counts for one type; counts accumulate over calls until CreateDHT or Clear
        /// empties them. Each element of data is one block: DC types count the category of its
        /// first value, AC types count the run-length symbols RLC makes from the zig-zagged block.
        /// </summary>
        public static void Analyze(List<List<int>> data, dhtType type)
        {
            // rlc
            List<RLC_AC> ac_rlc = null;

            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        for (int i = 0; i < data.Count; i++)
                        {
                            // E.g. three blocks whose first values fall in categories 2, 2 and 5
                            // leave the counts as {2: 2, 5: 1}.
                            int category = Categories.GetCategory(data[i][0]);

                            if (analyze_Y_DC.ContainsKey(category))
                            {
                                analyze_Y_DC[category]++;
                            }
                            else
                            {
                                analyze_Y_DC.Add(category, 1);
                            }
                        }
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        for (int i = 0; i < data.Count; i++)
                        {
                            int category = Categories.GetCategory(data[i][0]);

                            if (analyze_CbCr_DC.ContainsKey(category))
                            {
                                analyze_CbCr_DC[category]++;
                            }
                            else
                            {
                                analyze_CbCr_DC.Add(category, 1);
                            }
                        }
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        // Every symbol of every block counts, including end of block (0, 0) and
                        // sixteen-zero runs (15, 0), so they get codes too.
                        ac_rlc = RLC(data);

                        for (int i = 0; i < ac_rlc.Count; i++)
                        {
                            if (analyze_Y_AC.ContainsKey(ac_rlc[i].ToString()))
                            {
                                analyze_Y_AC[ac_rlc[i].ToString()]++;
                            }
                            else analyze_Y_AC.Add(ac_rlc[i].ToString(), 1);
                        }
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        ac_rlc = RLC(data);

                        for (int i = 0; i < ac_rlc.Count; i++)
                        {
                            if (analyze_CbCr_AC.ContainsKey(ac_rlc[i].ToString()))
                            {
                                analyze_CbCr_AC[ac_rlc[i].ToString()]++;
                            }
                            else analyze_CbCr_AC.Add(ac_rlc[i].ToString(), 1);
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Top-down code assignment for the tree CreateDHT merged: each child gets its parent's
        /// code plus "0" for lBranch or "1" for rBranch, e.g. root "" → "1" → "11" → "110".
        /// </summary>
        private static void GoTree(HuffTable ht)
        {
            // add binary sequence
            if (ht.lBranch != null)
            {
                // The child's own binary is still empty here, so this works out to the parent's
                // code plus one bit.
                ht.lBranch.binary = ht.lBranch.binary + ht.binary + "0";
                GoTree(ht.lBranch);
            }

            if (ht.rBranch != null) // put to rBranch
            {
                ht.rBranch.binary = ht.rBranch.binary + ht.binary + "1";
                GoTree(ht.rBranch);
            }

        }

        /// <summary>
        /// Sets up a table read from elsewhere for decoding: stores the per-length lists as the
        /// cached table, rebuilds the canonical codes from them and flips the dictionary so codes
        /// become keys. Afterward the dictionary maps code to name, so optimal GetBin_* lookups by
        /// name no longer find entries.
        /// </summary>
        public static void AssignTables(List<List<byte>> dht, dhtType type)
        {
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        // The caller's list itself becomes the cache, so GetDHT later returns it
                        // as given.
                        dht_DC_Y = dht;
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        dht_AC_Y = dht;
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        dht_DC_CbCr = dht;
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        dht_AC_CbCr = dht;
                        break;
                    }
            }

            // Writes name-to-code pairs for every symbol in dht; this has to happen before the
            // inversion below.
            CreateBinaryValues(dht, type);

            // switch key and value myTable
            Dictionary<string, string> table = new Dictionary<string, string>();
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        foreach (KeyValuePair<string, string> pair in Y_DC_table)
                        {
                            // Every entry present is inverted, including any left from before; two
                            // names with the same code would make Add throw.
                            table.Add(pair.Value, pair.Key);
                        }

                        // The new code-to-name dictionary replaces the field.
                        Y_DC_table = table;

                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        foreach (KeyValuePair<string, string> pair in Y_AC_table)
                        {
                            table.Add(pair.Value, pair.Key);
                        }

                        Y_AC_table = table;

                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        foreach (KeyValuePair<string, string> pair in CbCr_DC_table)
                        {
                            table.Add(pair.Value, pair.Key);
                        }

                        CbCr_DC_table = table;

                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        foreach (KeyValuePair<string, string> pair in CbCr_AC_table)
                        {
                            table.Add(pair.Value, pair.Key);
                        }

                        CbCr_AC_table = table;

                        break;
                    }
            }
        }

        /// <summary>
        /// Looks a bit string up in a dictionary inverted by AssignTables and returns the symbol
        /// built from its name, or null when the string is not a complete code of that table, which
        /// lets a caller tell a finished code from a prefix. DC types return an RLC_AC as well,
        /// built from the category name.
        /// </summary>
        public static RLC_AC TryTable(BinList bin, dhtType type)
        {
            RLC_AC rlc_ac = null;
            switch (type)
            {
                case dhtType.DC_luminance:
                    {
                        if (Y_DC_table.ContainsKey(bin.ToString()))
                        {
                            rlc_ac = new RLC_AC(Y_DC_table[bin.ToString()]);
                        }
                        break;
                    }
                case dhtType.AC_luminance:
                    {
                        if (Y_AC_table.ContainsKey(bin.ToString()))
                        {
                            rlc_ac = new RLC_AC(Y_AC_table[bin.ToString()]);
                        }
                        break;
                    }
                case dhtType.DC_chrominance:
                    {
                        if (CbCr_DC_table.ContainsKey(bin.ToString()))
                        {
                            rlc_ac = new RLC_AC(CbCr_DC_table[bin.ToString()]);
                        }
                        break;
                    }
                case dhtType.AC_chrominance:
                    {
                        if (CbCr_AC_table.ContainsKey(bin.ToString()))
                        {
                            rlc_ac = new RLC_AC(CbCr_AC_table[bin.ToString()]);
                        }
                        break;
                    }
            }

            return rlc_ac;
        }

        /// <summary>
        /// Turns each block into run-length AC symbols and returns them all in one list, block
        /// after block.
        /// </summary>
        private static List<RLC_AC> RLC(List<List<int>> allData)
        {
            List<RLC_AC> rlc_ac = new List<RLC_AC>();

            // for all 8x8
            for (int z = 0; z < allData.Count; z++)
            {
                // Zero count since the last nonzero AC value; starts over for each block.
                int runCounter = 0;
                // Start of this block's symbols in the shared list, so the coverage count and
                // trimming below touch only this block.
                int blockStart = rlc_ac.Count;

                // zig zag
                List<int> zigzag = HelpFunctions.GetZigZagFrom_8x8(allData[z]);

                
                // Index 0 is the DC value, so AC symbols start at 1; the bound is the block's own
                // length, which the zig-zag list has to match.
                for (int i = 1; i < allData[z].Count; i++)
                {
                    // not in rlc
                    if (zigzag[i] == 0)
                    {
                        runCounter++;

                        // The sixteenth zero in a row emits (15, 0) for a full run of sixteen and
                        // restarts the count, since runs above 15 have no row in the code tables.
                        if (runCounter > 15)
                        {
                            runCounter = 0;
                            rlc_ac.Add(new RLC_AC(15, 0));
                        }

                        continue;
                    }

                    // A nonzero value ends the run: the symbol carries the zeros before it, the
                    // category and the value itself.
                    rlc_ac.Add(new RLC_AC(runCounter, Categories.GetCategory(zigzag[i]), zigzag[i]));
                    runCounter = 0;
                }

                // remove all (F, 0)
                int sub = 1;
                // Counts the coefficient positions the block's symbols cover: 1 for DC plus, per
                // symbol, its run plus one, so (15, 0) counts 16; e.g. one symbol (0, 3) at index
                // 1 gives 1 + 1 = 2.
                for (int j = blockStart; j < rlc_ac.Count; j++)
                {
                    //  (run, 0)
                    sub += 1 + rlc_ac[j].run;
                }
                // Trailing (15, 0) symbols only describe zeros that end of block covers, so they
                // are dropped with 16 positions each; an all-zero AC block makes three of them (48
                // zeros, 15 left in the counter) and removing them brings the count back to 1. A
                // count still below 64 then gets end of block (0, 0); a block whose last
                // coefficient is nonzero covers all 64 and gets none.
                while(rlc_ac.Count > blockStart && rlc_ac[rlc_ac.Count - 1].run == 15 && rlc_ac[rlc_ac.Count - 1].size == 0)
                {
                    rlc_ac.RemoveAt(rlc_ac.Count - 1);
                    sub -= 16;
                }

                // add EOB to end => (0, 0)
                if (sub < 64) rlc_ac.Add(new RLC_AC(0, 0));
            }

            return rlc_ac;
        }

        /// <summary>
        /// Empties every count, code dictionary and cached list, so the next GetDHT or GetDHTsize
        /// rebuilds its table and CreateDHT can add names again; the fixed AC arrays are kept.
        /// </summary>
        public static void Clear()
        {
            dht_AC_CbCr.Clear();
            dht_AC_Y.Clear();
            dht_DC_CbCr.Clear();
            dht_DC_Y.Clear();

            analyze_CbCr_AC.Clear();
            analyze_CbCr_DC.Clear();
            analyze_Y_AC.Clear();
            analyze_Y_DC.Clear();

            Y_AC_table.Clear();
            CbCr_AC_table.Clear();
            Y_DC_table.Clear();
            CbCr_DC_table.Clear();
        }
    }
}
