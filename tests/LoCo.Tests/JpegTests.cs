/*
 * Tests SJPG's JPEG writer and OJPG's reader on images drawn in code, comparing the pixels read
 * back with the source image or with what ODefault reads from the same file. Png draws a bitmap,
 * saves it as PNG and loads it through ODefault, which gives the ImageInformation that SJPG takes.
 * Other helpers build altered JPEG byte streams (merged table segments, an embedded thumbnail, a
 * shortened width) to check that OJPG reads them as ODefault does. Further tests cover the
 * quantization tables, bit-level output, the zig-zag order and logging. Files have fixed names in
 * the current directory, and QuantizationTables and Log keep static state, so parallel test runs
 * are turned off.
 */
using LoCo;
using LoCo.Src.Debug;
using LoCo.Src.FileManagement;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.FileManagement.Help.JPG;
using LoCo.Src.FileManagement.OpenFormats;
using LoCo.Src.FileManagement.SaveFormats;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LoCo.Tests
{
    public class JpegTests
    {
        // 37 x 21 needs padding blocks in both directions for every subsampling.
        internal static ImageInformation Png(string name, Func<int, int, Color> pixel, int width = 37, int height = 21)
        {
            // 24 bits per pixel, so general.bitDepth reads 24, and general.size is the length of
            // the PNG that is written.
            Bitmap bitmap = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            for (int y = 0; y < height; y++)
                for (int x = 0; x < width; x++)
                    bitmap.SetPixel(x, y, pixel(x, y));
            string path = Path.GetFullPath(name + ".png");
            bitmap.Save(path, ImageFormat.Png);
            return new ODefault().OpenFile(path);
        }

        internal static Color Gradient(int x, int y)
        {
            // A yellow disc of radius 6 (6² = 36) centred at (18, 10) gives sharp colour edges.
            // Outside it, red falls from 255 to 39 at x = 36, green rises from 40 to 100 at y =
            // 20, and blue rises from 0 to 216.
            bool circle = (x - 18) * (x - 18) + (y - 10) * (y - 10) < 36;
            return circle ? Color.Yellow : Color.FromArgb(255 - x * 6, 40 + y * 3, x * 6);
        }

        static ImageInformation SaveAndOpen(ImageInformation image, SaveOptions_JPEG option)
        {
            // GetPath gives a relative name, made absolute here, so each option writes its own
            // file in the current directory.
            string path = Path.GetFullPath(option.GetPath());
            new SJPG(image, path, option).SaveFile();
            return new OJPG(null).OpenFile(path);
        }

        static double MeanError(Image a, Image b)
        {
            // Both images must be Bitmaps of the same size: the casts throw otherwise, and only
            // a's size is walked.
            Bitmap x = (Bitmap)a, y = (Bitmap)b;
            double sum = 0;
            for (int j = 0; j < x.Height; j++)
                for (int i = 0; i < x.Width; i++)
                {
                    Color p = x.GetPixel(i, j), q = y.GetPixel(i, j);
                    sum += Math.Abs(p.R - q.R) + Math.Abs(p.G - q.G) + Math.Abs(p.B - q.B);
                }
            // Mean absolute difference per channel over all pixels, on a 0..255 scale; for
            // example, if every pixel differs by 3 in red only, the result is 1.
            return sum / (3.0 * x.Width * x.Height);
        }

        [Fact]
        public void OpenPng_GoesThroughODefaultWithItsInformation()
        {
            ImageInformation image = Png("open", Gradient);

            Assert.Equal(37, image.general.width);
            Assert.Equal(21, image.general.height);
            Assert.Equal(24, image.general.bitDepth);
            Assert.Equal(new FileInfo("open.png").Length, image.general.size);
        }

        [Fact]
        public void Save_EveryVariantOfTheFilterReadsBackThroughOJPG()
        {
            ImageInformation image = Png("save", Gradient);

            foreach (SaveOptions_JPEG option in new MainForm().saveFileOptions.Cast<SaveOptions_JPEG>())
            {
                ImageInformation read = SaveAndOpen(image, option);
                Assert.True(read != null, option.ToString());
                Assert.Equal(37, read.general.width);
                Assert.Equal(21, read.general.height);
                // Only the 95% tables are held to a pixel-error bound; the other qualities only
                // have to read back at the right size.
                if (option.qtype != QuantizationTables.Q_type.Q95)
                    continue;
                // Subsampling halves the chroma resolution, which blurs the colour edges of the
                // yellow disc, so 4:2:2 and 4:2:0 get a looser bound.
                double limit = option.subsample == SJPG.chromaSubsampling.subsample_444 ? 3 : 12;
                Assert.True(MeanError(image.data, read.data) < limit, option + ": " + MeanError(image.data, read.data));
            }
        }

        [Fact]
        public void Save_ParallelWritesTheSameFileAsSequential()
        {
            ImageInformation image = Png("parallel", Gradient);
            foreach (SJPG.chromaSubsampling subsample in Enum.GetValues(typeof(SJPG.chromaSubsampling)))
            {
                // The two options differ only in the last flag, which selects the parallel path;
                // the bytes have to match for each subsampling value of the enum.
                SaveOptions_JPEG sequential = new SaveOptions_JPEG(subsample, QuantizationTables.Q_type.Q75, false, false);
                SaveOptions_JPEG parallel = new SaveOptions_JPEG(subsample, QuantizationTables.Q_type.Q75, false, true);
                new SJPG(image, "seq.jpg", sequential).SaveFile();
                new SJPG(image, "par.jpg", parallel).SaveFile();
                Assert.Equal(File.ReadAllBytes("seq.jpg"), File.ReadAllBytes("par.jpg"));
            }
        }

        // libjpeg, behind ODefault, rejects a Huffman table that holds the all-ones code.
        [Fact]
        public void SaveOptimal_ReadsThroughODefaultAsThroughOJPG()
        {
            ImageInformation image = Png("optimal", Gradient);

            // Only the optimal 75% variants are checked, decoded by OJPG and by ODefault and
            // compared with each other.
            foreach (SaveOptions_JPEG option in new MainForm().saveFileOptions.Cast<SaveOptions_JPEG>().Where(o => o.optimal && o.qtype == QuantizationTables.Q_type.Q75))
            {
                ImageInformation read = SaveAndOpen(image, option);
                ImageInformation other = new ODefault().OpenFile(Path.GetFullPath(option.GetPath()));
                Assert.True(MeanError(read.data, other.data) < 2, option + ": " + MeanError(read.data, other.data));
                other.data.Dispose();
            }
        }

        // Layouts that other writers use, made from a file of SJPG's; OJPG must read each as
        // libjpeg (behind ODefault) does.
        [Fact]
        public void OpenJpeg_ReadsTheLayoutsOfOtherWriters()
        {
            ImageInformation image = Png("layouts", Gradient);
            SaveOptions_JPEG option = new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_444, QuantizationTables.Q_type.Q75);
            new SJPG(image, "layouts.jpg", option).SaveFile();
            byte[] jpeg = File.ReadAllBytes("layouts.jpg");
            ImageInformation thumbnail = Png("thumbnail", (x, y) => Color.Blue, 8, 8);
            new SJPG(thumbnail, "thumbnail.jpg", new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_420, QuantizationTables.Q_type.Q05)).SaveFile();
            byte[] thumb = File.ReadAllBytes("thumbnail.jpg");
            // After the two-byte SOI, the APP0 marker sits at offsets 2..3 and its big-endian
            // length at 4..5; the length counts itself but not the marker, so the segment ends at
            // 4 + length, for example 20 for a length of 16.
            int app0End = 4 + (jpeg[4] << 8 | jpeg[5]);
            // The APP1 length is the thumbnail plus its own two bytes, written high byte then low
            // byte. The thumbnail is a whole JPEG with its own markers, so a reader has to skip
            // the segment by its length, not by searching for markers.
            byte[] app1 = new byte[] { 0xFF, 0xE1, (byte)((thumb.Length + 2) >> 8), (byte)(thumb.Length + 2) };

            // Both quantization tables in one DQT segment, all Huffman tables in one DHT segment,
            // and a metadata segment that holds a thumbnail.
            AssertReadsAsLibjpeg("dqt", Merge(jpeg, 0xDB), 37);
            AssertReadsAsLibjpeg("dht", Merge(jpeg, 0xC4), 37);
            AssertReadsAsLibjpeg("app1", jpeg.Take(app0End).Concat(app1).Concat(thumb).Concat(jpeg.Skip(app0End)).ToArray(), 37);

            // Padding blocks whose DC differs from the block before: a 4:2:2 file of two block
            // columns, dark and bright, told that it is one block wide.
            ImageInformation halves = Png("halves", (x, y) => x < 8 ? Color.FromArgb(60, 60, 60) : Color.FromArgb(200, 200, 200), 16, 16);
            // At 4:2:2 a 16 x 16 image is one MCU holding two luminance blocks side by side, dark
            // and bright.
            new SJPG(halves, "halves.jpg", new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_422, QuantizationTables.Q_type.Q95)).SaveFile();
            byte[] padded = File.ReadAllBytes("halves.jpg");
            // Finds the SOF0 marker FF C0.
            int sof = Enumerable.Range(0, padded.Length).First(i => padded[i] == 0xFF && padded[i + 1] == 0xC0);
            // SOF0 holds the marker (2 bytes), the length (2), the precision (1), the height (2)
            // and then the width (2), so sof + 8 is the low byte of the width. The high byte is
            // already 0 for 16, so the width becomes 8 and the bright block becomes padding.
            padded[sof + 8] = 8;
            AssertReadsAsLibjpeg("padding", padded, 8);
        }

        /// <summary>
        /// Writes the bytes, reads them with OJPG and with ODefault, and requires a result, the
        /// expected width and a mean error below 2; the ODefault bitmap is disposed afterwards.
        /// </summary>
        static void AssertReadsAsLibjpeg(string name, byte[] jpeg, int width)
        {
            string path = Path.GetFullPath(name + ".jpg");
            File.WriteAllBytes(path, jpeg);
            ImageInformation read = new OJPG(null).OpenFile(path);
            ImageInformation other = new ODefault().OpenFile(path);
            Assert.True(read != null, name);
            Assert.Equal(width, read.general.width);
            Assert.True(MeanError(read.data, other.data) < 2, name + ": " + MeanError(read.data, other.data));
            other.data.Dispose();
        }

        // Moves the tables of every segment with the marker into one segment, where the first was.
        static byte[] Merge(byte[] jpeg, byte marker)
        {
            // head starts with the SOI; table payloads collect in tables, and at keeps the
            // position in head where the first matching segment stood.
            List<byte> head = jpeg.Take(2).ToList(), tables = new List<byte>();
            int pos = 2, at = -1;
            // Walks the segments up to the start of scan (DA); each big-endian length counts
            // itself, so a whole segment is length + 2 bytes including the marker.
            while (jpeg[pos + 1] != 0xDA)
            {
                int length = jpeg[pos + 2] << 8 | jpeg[pos + 3];
                if (jpeg[pos + 1] != marker)
                    head.AddRange(jpeg.Skip(pos).Take(length + 2));
                else
                {
                    at = at < 0 ? head.Count : at;
                    // Keeps only the payload, after marker and length; for example, a DQT of
                    // length 67 gives 65 bytes, so two of them merge into one segment of length
                    // 132.
                    tables.AddRange(jpeg.Skip(pos + 4).Take(length - 2));
                }
                pos += length + 2;
            }
            head.InsertRange(at, new byte[] { 0xFF, marker, (byte)((tables.Count + 2) >> 8), (byte)(tables.Count + 2) }.Concat(tables));
            // Everything from the SOS marker onwards, the entropy-coded data included, is appended
            // unchanged.
            return head.Concat(jpeg.Skip(pos)).ToArray();
        }

        [Fact]
        public void ScanBits_PadWithOnesAndHeaderValuesReadBigEndian()
        {
            MemoryStream stream = new MemoryStream();
            BinaryWriter writer = new BinaryWriter(stream);
            long size = 0;
            // The eleven bits fill one whole byte, 10110011 = 0xB3; the remaining "101" comes back
            // as a new BinList.
            BinList rest = new BinList("10110011101").WriteToFile(writer, ref size);
            // The final write pads the three bits with ones: 101 11111 = 0xBF.
            rest.WriteToFile(writer, ref size, true);

            Assert.Equal(new byte[] { 0xB3, 0xBF }, stream.ToArray());
            // size counts the bytes written: one from each call.
            Assert.Equal(2, size);
            Assert.Equal(0x1234, new ByteArray(2, 0x1234).GetValue_uint());
        }

        // Every block carries one AC coefficient after a long run of zeros: in luminance after 19
        // zeros (a ZRL, then run 3), in Cb after 15 zeros (run 15, category 2 in the chroma table).
        [Fact]
        public void LongZeroRuns_DecodeInPlace()
        {
            // Value of the 8 x 8 DCT basis function of frequency (u, v) at the pixel's position
            // within its block.
            Func<int, int, int, int, double> basis = (x, y, u, v) =>
                Math.Cos(Math.PI * u * (2 * (x % 8) + 1) / 16) * Math.Cos(Math.PI * v * (2 * (y % 8) + 1) / 16);
            // Row-major indices of zig-zag positions 20 and 16, the coefficients that carry the
            // signal in luminance and in Cb.
            int luma = RowMajorIndex(20), chroma = RowMajorIndex(16);
            ImageInformation image = Png("zeros", (x, y) =>
            {
                // The frequency index splits into column u = index % 8 and row v = index / 8.
                double Y = 128 + 20 * basis(x, y, luma % 8, luma / 8);
                double Cb = 31 * basis(x, y, chroma % 8, chroma / 8);
                // The YCbCr to RGB conversion with Cr = 0: red equals Y, green is Y - 0.34414 Cb,
                // and blue is Y + 1.772 Cb.
                return Color.FromArgb(Clamp(Y), Clamp(Y - 0.34414 * Cb), Clamp(Y + 1.772 * Cb));
            }, 32, 16);

            // 32 x 16 at 4:4:4 is four by two whole blocks, so no padding blocks enter this test.
            ImageInformation read = SaveAndOpen(image, new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_444, QuantizationTables.Q_type.Q75));

            Assert.NotNull(read);
            Assert.True(MeanError(image.data, read.data) < 4, "mean error " + MeanError(image.data, read.data));
        }

        // Row-major index of the zig-zag position.
        static int RowMajorIndex(int zigzagPosition)
        {
            // Fed 0..63, the zig-zag reordering yields, at each position, the row-major index it
            // takes; for example, position 2 gives 8.
            List<int> identity = Enumerable.Range(0, 64).ToList();
            return HelpFunctions.GetZigZagFrom_8x8(identity)[zigzagPosition];
        }

        static int Clamp(double value)
        {
            // Rounds first, then clamps to the 0..255 range of a colour channel.
            return (int)Math.Max(0, Math.Min(255, Math.Round(value)));
        }

        [Fact]
        public void QuantizationTables_FollowTheQuality()
        {
            int[,] std = QuantizationTables.GetQTable(QuantizationTables.Q_type.Qstd, true);
            Assert.Equal(16, std[0, 0]);
            Assert.Equal(11, std[0, 1]);
            Assert.Equal(99, QuantizationTables.GetQTable(QuantizationTables.Q_type.Qstd, false)[7, 7]);
            Assert.Equal(std, QuantizationTables.GetQTable(QuantizationTables.Q_type.Q50, true));
            Assert.All(QuantizationTables.GetQTable(QuantizationTables.Q_type.Q100, false).Cast<int>(), e => Assert.Equal(1, e));
            // Q75 scales by 200 - 150 = 50 percent: (16 * 50 + 50) / 100 = 8.
            Assert.Equal(8, QuantizationTables.GetQTable(QuantizationTables.Q_type.Q75, true)[0, 0]);
            // Q05 scales by 5000 / 5 = 1000 percent: (16 * 1000 + 50) / 100 = 160, and 99 becomes
            // 990, which is held at 255.
            Assert.Equal(160, QuantizationTables.GetQTable(QuantizationTables.Q_type.Q05, true)[0, 0]);
            Assert.Equal(255, QuantizationTables.GetQTable(QuantizationTables.Q_type.Q05, true)[7, 7]);

            List<double> block = Enumerable.Repeat(0.0, 64).ToList();
            block[0] = -83.5;
            block[9] = 24;
            List<int> q = QuantizationTables.GetQ_data(block, QuantizationTables.Q_type.Q75, true);
            // -83.5 / 8 = -10.4375, which rounds to -10.
            Assert.Equal(-10, q[0]);
            // Index 9 is u = 1, v = 1, whose Q75 entry is (12 * 50 + 50) / 100 = 6; 24 / 6 = 4.
            Assert.Equal(4, q[9]);

            // Replaces the static luminance table with 1..64, so the block is multiplied entry by
            // entry: -3 * 1, 5 * 2 and 2 * 3.
            QuantizationTables.LoadReadTable(Enumerable.Range(1, 64).ToList(), true);
            Assert.Equal(new List<int> { -3, 10, 6 }, QuantizationTables.Dequantization(new List<int> { -3, 5, 2 }, true));
        }

        [Fact]
        public void OJPG_ReturnsNullForAFileItCannotRead()
        {
            Png("notjpeg", Gradient);
            // A PNG with a .jpg name: OJPG has to reject it by returning null, while ODefault
            // still opens the same file.
            File.Copy("notjpeg.png", "notjpeg.jpg", true);

            Assert.Null(new OJPG(null).OpenFile(Path.GetFullPath("notjpeg.jpg")));
            Assert.NotNull(new ODefault().OpenFile(Path.GetFullPath("notjpeg.jpg")));
        }

        [Fact]
        public void Logs_DisabledWriteNothingAndEnabledWrite()
        {
            // fileName is a private static field of Log, read by reflection.
            string file = (string)typeof(Log).GetField("fileName", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null);
            Log.Enable(true);
            Log.Add("before");
            // Backslashes become the platform's directory separator, so the path also resolves
            // where the separator is '/'.
            string logPath = file.Replace('\\', Path.DirectorySeparatorChar);

            Log.Enable(false);
            // The file length is taken after disabling and compared after an Add, so any write
            // while disabled would show.
            long length = new FileInfo(logPath).Length;
            Log.Add("while disabled");
            Assert.Equal(length, new FileInfo(logPath).Length);

            Log.Enable(true);
            Log.Add("after");
            Assert.EndsWith("after", File.ReadAllLines(logPath).Last());

            // A matrix shorter than its size goes to Error.txt and leaves the log file writable.
            Log.AddMatrix2D("short", new List<byte> { 1, 2, 3 }, 2, 2);
            Log.Add("after the matrix");
            Assert.EndsWith("after the matrix", File.ReadAllLines(logPath).Last());
        }
    }
}
