using System;
using System.Collections.Generic;

namespace LoCo.Src.FileManagement.Help.JPG
{
    /// <summary>
    /// Matice do receptáře datových jednotek jednolivých složek
    /// </summary>
    public class JPG_Data
    {
        /// <summary>
        /// Block side length used for counting and cutting blocks.
        /// </summary>
        readonly int DCT_CAP;

        public List<byte> Y { get; set; }
        public List<byte> Cb { get; set; }
        public List<byte> Cr { get; set; }

        public Size size_Y { get; set; }
        public Size size_CbCr { get; set; }


        public JPG_Data(int cap)
        {
            this.Y = new List<byte>();
            this.Cb = new List<byte>();
            this.Cr = new List<byte>();

            this.size_Y = new Size();
            this.size_CbCr = new Size();

            DCT_CAP = cap;
        }


        /// <summary>
        /// Získání počtu subjednotek pro fragmentaci matic
        /// </summary>
        /// <param name="width">Vrací šířku v bunkách matice</param>
        /// <param name="height">Vrací výšku v bunkách matice</param>
        /// <param name="type">Typ matice</param>
        public void GetWidthHeight_matrix(out int width, out int height, HelpFunctions.YCbCr_type type)
        {
            switch (type)
            {
                case HelpFunctions.YCbCr_type.Y:
                    // Rounds up so a partial edge block still counts, e.g. width 20 with cap 8
                    // gives 3 blocks.
                    width = (int)Math.Ceiling((double)size_Y.width / DCT_CAP);
                    height = (int)Math.Ceiling((double)size_Y.height / DCT_CAP);
                    break;
                case HelpFunctions.YCbCr_type.Cb:
                case HelpFunctions.YCbCr_type.Cr:
                default:
                    width = (int)Math.Ceiling((double)size_CbCr.width / DCT_CAP);
                    height = (int)Math.Ceiling((double)size_CbCr.height / DCT_CAP);
                    break;
            }
        }

        /// <summary>
        /// Získání aktuální úpravy tří složek matice a načtení z ní list 8x8 subjednotky
        /// </summary>
        /// <param name="block_x">Pozice offsetu v dané layer vůči ose x</param>
        /// <param name="block_y">Pozice offsetu v dané layer vůči ose y</param>
        /// <returns></returns>
        public List<int> GetMatrix(int block_x, int block_y, HelpFunctions.YCbCr_type type)
        {
            // Returns 64 level-shifted samples (value minus 128, range -128..127) in row-major
            // order for one block.
            List<int> data = new List<int>();
            List<byte> layer;

            int width;
            int height;
            switch (type)
            {
                case HelpFunctions.YCbCr_type.Y:
                    width = size_Y.width;
                    height = size_Y.height;
                    layer = Y;
                    break;
                default:
                    layer = type == HelpFunctions.YCbCr_type.Cb ? Cb : Cr;
                    width = size_CbCr.width;
                    height = size_CbCr.height;
                    break;
            }
            
            // nepřevyšovat buňky
            int n_width = (int)Math.Ceiling((double)width / DCT_CAP);
            int n_height = (int)Math.Ceiling((double)height / DCT_CAP);

            // margin
            int patch_mod;
            // pokud přesáhneme jinak spočítám spojitost
            if (width % DCT_CAP != 0)
                patch_mod = block_x * DCT_CAP + block_y * ((n_width - 1) * DCT_CAP * DCT_CAP + DCT_CAP * (width % DCT_CAP));
            else
                patch_mod = block_x * DCT_CAP + block_y * (n_width * DCT_CAP * DCT_CAP);

            // poslední patch nesedí na velikost v dané ose kontrola
            if ((block_y == n_height - 1 && height % DCT_CAP != 0)
                || 
                (block_x == n_width - 1 && width % DCT_CAP != 0))
            {
                List<int> temp = new List<int>();

                // offset y
                int temp_height = (block_y == n_height - 1 && height % DCT_CAP != 0) ?
                    height % DCT_CAP : DCT_CAP;
                int temp_width = (block_x == n_width - 1 && width % DCT_CAP != 0) ?
                    width % DCT_CAP : DCT_CAP;

                for (int j = 0; j < temp_height; j++)
                {
                    for (int i = 0; i < temp_width; i++)
                    {
                        int index = patch_mod + i + j * width;
                        temp.Add(layer[index] - 128);
                    }
                }

                try
                {
                    // vyplnit přetečené pole a vrácení distribuce pro FDCT jednotku
                    data = FillTo_8x8(temp, temp_width, temp_height);
                }
                catch (Exception ex)
                {
                    // Adds the block coordinates to the message so a failing block can be located.
                    throw new ArgumentOutOfRangeException(ex.ToString() + "\nx:" + block_x + " y:" + block_y);
                }
            }
            else
            {
                for (int j = 0; j < DCT_CAP; j++)
                {
                    for (int i = 0; i < DCT_CAP; i++)
                    {
                        int index = patch_mod + i + j * width;
                        data.Add(layer[index] - 128);
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Doplnění z original_size (o)x8
        /// </summary>
        /// <param name="data">Matice</param>
        /// <param name="orig_width">originální šířka</param>
        /// <param name="orig_height">originální výška</param>
        /// <returns></returns>
        List<int> FillTo_8x8(List<int> data, int orig_width, int orig_height)
        {
            List<int> temp = new List<int>();

            for (int j = 0; j < DCT_CAP; j++)
            {
                for (int i = 0; i < DCT_CAP; i++)
                {
                    int index;
                    if (i >= orig_width && j < orig_height)
                    {
                        index = orig_width - 1 + j * orig_width;
                    }
                    else if (i < orig_width && j >= orig_height)
                    {
                        index = i + (orig_height - 1) * orig_width;
                    }
                    else if (i >= orig_width && j >= orig_height)
                    {
                        index = orig_width - 1 + (orig_height - 1) * orig_width;
                    }
                    else
                    {
                        index = i + j * orig_width;
                    }

                    temp.Add(data[index]);
                }
            }

            return temp;
        }
    }
}
