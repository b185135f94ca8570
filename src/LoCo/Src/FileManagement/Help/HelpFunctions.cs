/*
 * Provides helpers for a JPEG-style encoder. They pull one channel out of a YCbCr pixel list or a
 * Bitmap as a flat byte list, clamp an int into the byte range, and reorder an 8x8 block between
 * row-major order and zigzag scan order. The zigzag walk lives only in the List overload of
 * GetZigZagFrom_8x8; the array overload feeds it, and Get8x8From_ZigZag reuses it to build the
 * inverse, so a change to the walk changes both directions.
 */
using LoCo.Src.FileManagement.Help.JPG;
using System.Collections.Generic;
using System;
using System.Drawing;

namespace LoCo.Src.FileManagement.Help
{
    /// <summary>
    /// Obecná pomocná třída
    /// </summary>
    public static class HelpFunctions
    {
        #region TYPES

        /// <summary>
        /// Selects the channel GetByteFromYCbCrLists extracts; JPG_Data also uses it to pick a
        /// layer, sizing Cb and Cr alike.
        /// </summary>
        public enum YCbCr_type
        {
            Y,
            Cb,
            Cr
        }

        public enum RGBA_type
        {
            R,
            G,
            B,
            A
        }

        #endregion


        #region GET_SPLIT_POINTS

        /// <summary>
        /// Získání listu typu byte ze seznamu YCbCr
        /// </summary>
        /// <param name="type">Typ parametru</param>
        /// <param name="list">Zdroj</param>
        /// <returns></returns>
        public static List<byte> GetByteFromYCbCrLists(List<YCbCr_pixel> list, YCbCr_type type)
        {
            List<byte> res = new List<byte>();

            // One byte per pixel in list order, so the result has as many entries as the input.
            foreach (var item in list)
            {
                switch (type)
                {
                    case YCbCr_type.Y:
                        res.Add(item.Y);
                        break;
                    case YCbCr_type.Cb:
                        res.Add(item.Cb);
                        break;
                    case YCbCr_type.Cr:
                        res.Add(item.Cr);
                        break;
                }
            }

            return res;
        }

        /// <summary>
        /// Získání seznamu z RGB matrix
        /// </summary>
        /// <param name="type">Typ parametru</param>
        /// <param name="rgb">Zdrojová matrix</param>
        /// <returns></returns>
        public static List<byte> GetByteFromRGBLists(Bitmap rgb, RGBA_type type)
        {
            List<byte> res = new List<byte>();
            
            // Rows form the outer loop, so bytes come out row-major at x + y * Width, the layout
            // JPG_Data.GetMatrix indexes.
            for (int y = 0; y < rgb.Height; y++)
            {
                for (int x = 0; x < rgb.Width; x++)
                {
                    switch (type)
                    {
                        case RGBA_type.R:
                            res.Add(rgb.GetPixel(x, y).R);
                            break;
                        case RGBA_type.G:
                            res.Add(rgb.GetPixel(x, y).G);
                            break;
                        case RGBA_type.B:
                            res.Add(rgb.GetPixel(x, y).B);
                            break;
                        case RGBA_type.A:
                            res.Add(rgb.GetPixel(x, y).A);
                            break;
                    }
                }
            }

            return res;
        }

        #endregion


        #region TRUNC

        /// <summary>
        /// Oříznutí čísla do rozmezí 255 a 0
        /// </summary>
        /// <param name="number">Vstupní číslo</param>
        /// <returns></returns>
        public static byte TruncBoundaries_byte(int number)
        {
            // Clamps rather than wraps: 300 gives 255 and -5 gives 0, where a bare cast would give
            // 44 and 251.
            return (byte)(number > 255 ? 255 : number < 0 ? 0 : number);
        }

        #endregion


        #region ZIGZAG

        /// <summary>
        /// Výpočet z matice 8x8 přeskládání do zigzag vektoru
        /// </summary>
        /// <param name="data">Datovvá matice</param>
        /// <returns></returns>
        public static List<int> GetZigZagFrom_8x8(int[,] data)
        {
            int side = 8;
            List<int> temp = new List<int>(new int[side * side]);

            for (int j = 0; j < side; j++)
            {
                for (int i = 0; i < side; i++)
                {
                    // The first array index is the row: data[j, i] goes to i + j * 8, and only the
                    // top-left 8x8 of a larger array is read.
                    int index = i + j * side;
                    temp[index] = data[j, i];
                }
            }

            return GetZigZagFrom_8x8(temp);
        }

        /// <summary>
        /// Výpočet z matice 8x8 přeskládání do zigzag vektoru
        /// </summary>
        /// <param name="data">Datovvá matice</param>
        /// <returns></returns>
        public static List<int> GetZigZagFrom_8x8(List<int> data)
        {
            int side = 8;
            List<int> result = new List<int>();

            if (data.Count != side * side)
                throw new IndexOutOfRangeException("Velikost matice se nerovna - 8x8");

            // (x, y) is column and row; with down true each step is x+1, y-1, otherwise x-1, y+1,
            // giving 0, 1, 8, 16, 9, 2, 3, 10, ...
            int x = 0;
            int y = 0;
            bool end = false;
            bool down = true;
            while (end == false)
            {
                int index = x + y * side;
                result.Add(data[index]);

                if (down)
                {
                    x++;
                    y--;

                    if (y < 0)
                    {
                        y = 0;
                        down = false;
                    }

                    // Off the right edge: x back to 7 and y + 2 lands directly below the last
                    // visited cell.
                    if (x == side)
                    {
                        x = side - 1;
                        y += 2;
                        down = false;
                    }
                }
                else
                {
                    x--;
                    y++;

                    // Off the left column: stay on the new row at column 0 and turn; at the
                    // bottom-left corner the extra x-- lets the check below turn (-1, 8) into (1,
                    // 7), so 56 is followed by 57.
                    if (x < 0)
                    {
                        x = 0;
                        down = true;

                        if (y == side)
                            x--;
                    }

                    // Off the bottom row: row 7, two columns right, i.e. the cell right of the
                    // last one.
                    if (y == side)
                    {
                        y = side - 1;
                        x += 2;
                        down = true;
                    }
                }

                // Stops right after index 63 is added, so a 64-entry input yields 64 entries.
                if (index == side * side - 1)
                    end = true;
            }

            return result;
        }

        /// <summary>
        /// Výpočet z ZigZag vstupního vektoru vrácení matice 8x8
        /// </summary>
        /// <param name="zigzag">Datová matice</param>
        /// <returns></returns>
        public static List<int> Get8x8From_ZigZag(List<int> zigzag)
        {
            int side = 8;
            List<int> result = new List<int>(new int[side * side]);

            // Zigzagging the indices 0..63 gives, at position j, the row-major cell of the j-th
            // zigzag element; since temp starts 0, 1, 8, 16, zigzag[3] is written to result[16].
            List<int> temp = new List<int>();
            for (int j = 0; j < side * side; j++)
                temp.Add(j);

            temp = GetZigZagFrom_8x8(temp);

            // Shorter input leaves the rest 0; over 64 entries makes temp[j] throw
            // ArgumentOutOfRangeException.
            for (int j = 0; j < zigzag.Count; j++)
            {
                result[temp[j]] = zigzag[j];
            }

            return result;
        }

        #endregion
    }
}
