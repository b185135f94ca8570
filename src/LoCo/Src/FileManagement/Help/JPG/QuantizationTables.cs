using System;
using System.Collections.Generic;

namespace LoCo.Src.FileManagement.Help.JPG
{
    /// <summary>
    /// Quantization tables: the ones SJPG writes, chosen by quality, and the ones OJPG read from a
    /// file. Every table is 8x8 in row-major order, indexed [v, u] or u + v * 8.
    /// </summary>
    public static class QuantizationTables
    {
        public enum Q_type
        {
            Qstd,
            Q100,
            Q95,
            Q75,
            Q50,
            Q25,
            Q05
        }

        /// <summary>
        /// Standard JPEG luminance table (ITU-T T.81, Annex K).
        /// </summary>
        private static readonly int[,] std_luminance =
        {
            { 16, 11, 10, 16, 24, 40, 51, 61 },
            { 12, 12, 14, 19, 26, 58, 60, 55 },
            { 14, 13, 16, 24, 40, 57, 69, 56 },
            { 14, 17, 22, 29, 51, 87, 80, 62 },
            { 18, 22, 37, 56, 68, 109, 103, 77 },
            { 24, 35, 55, 64, 81, 104, 113, 92 },
            { 49, 64, 78, 87, 103, 121, 120, 101 },
            { 72, 92, 95, 98, 112, 100, 103, 99 }
        };

        /// <summary>
        /// Standard JPEG chrominance table (ITU-T T.81, Annex K).
        /// </summary>
        private static readonly int[,] std_chrominance =
        {
            { 17, 18, 24, 47, 99, 99, 99, 99 },
            { 18, 21, 26, 66, 99, 99, 99, 99 },
            { 24, 26, 56, 99, 99, 99, 99, 99 },
            { 47, 66, 99, 99, 99, 99, 99, 99 },
            { 99, 99, 99, 99, 99, 99, 99, 99 },
            { 99, 99, 99, 99, 99, 99, 99, 99 },
            { 99, 99, 99, 99, 99, 99, 99, 99 },
            { 99, 99, 99, 99, 99, 99, 99, 99 }
        };

        /// <summary>
        /// Tables read by OJPG from the DQT segments, row-major.
        /// </summary>
        private static List<int> read_luminance = new List<int>();
        private static List<int> read_chrominance = new List<int>();

        /// <summary>
        /// Returns the table for the quality. Qstd gives the standard table; the others scale it
        /// the IJG way: by 5000/q percent below 50 and by 200-2q percent from 50, with every entry
        /// kept within 1..255, so Q100 is all ones and Q50 equals Qstd.
        /// </summary>
        public static int[,] GetQTable(Q_type type, bool luminance)
        {
            int[,] std = luminance ? std_luminance : std_chrominance;
            int quality;
            switch (type)
            {
                case Q_type.Q100:
                    quality = 100;
                    break;
                case Q_type.Q95:
                    quality = 95;
                    break;
                case Q_type.Q75:
                    quality = 75;
                    break;
                case Q_type.Q50:
                    quality = 50;
                    break;
                case Q_type.Q25:
                    quality = 25;
                    break;
                case Q_type.Q05:
                    quality = 5;
                    break;
                case Q_type.Qstd:
                default:
                    return (int[,])std.Clone();
            }

            int scale = quality < 50 ? 5000 / quality : 200 - 2 * quality;
            int[,] table = new int[8, 8];
            for (int v = 0; v < 8; v++)
            {
                for (int u = 0; u < 8; u++)
                {
                    table[v, u] = Math.Min(255, Math.Max(1, (std[v, u] * scale + 50) / 100));
                }
            }
            return table;
        }

        /// <summary>
        /// Quantises one block of 64 DCT coefficients; SJPG's sequential and parallel paths both
        /// use it, so they write the same file.
        /// </summary>
        public static List<int> GetQ_data(List<double> dct, Q_type type, bool luminance)
        {
            int[,] QTable = GetQTable(type, luminance);
            List<int> result = new List<int>();
            for (int v = 0; v < 8; v++)
            {
                for (int u = 0; u < 8; u++)
                {
                    // Math.Round rounds halves to even by default, for example 2.5 becomes 2 and
                    // 3.5 becomes 4.
                    result.Add((int)Math.Round(dct[u + v * 8] / QTable[v, u]));
                }
            }
            return result;
        }

        /// <summary>
        /// Keeps a table read from a file (row-major) for Dequantization.
        /// </summary>
        public static void LoadReadTable(List<int> table, bool luminance)
        {
            if (luminance)
                read_luminance = table;
            else
                read_chrominance = table;
        }

        /// <summary>
        /// Multiplies each coefficient of a row-major block by the entry of the table read.
        /// </summary>
        public static List<int> Dequantization(List<int> block, bool luminance)
        {
            List<int> table = luminance ? read_luminance : read_chrominance;
            List<int> result = new List<int>();
            for (int i = 0; i < block.Count; i++)
            {
                result.Add(block[i] * table[i]);
            }
            return result;
        }
    }
}
