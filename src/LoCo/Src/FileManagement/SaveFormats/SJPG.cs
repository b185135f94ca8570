/*
 * Writes an image as a baseline JPEG file through a pipeline that SaveFile runs in a fixed order:
 * per-pixel RGB to YCbCr, chroma averaging for 4:4:4, 4:2:2 or 4:2:0, an 8x8 forward DCT with
 * quantization (serially or with one background worker per block), DC differencing, zero-block
 * padding of the luma grid, optional Huffman table building, and then the marker segments and the
 * entropy-coded scan. Each stage reads what the previous stage left in shared fields (data, the
 * dct_ and q_ lists, the block counts, datasize), so the stages cannot be reordered.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Threading;
using LoCo.Src.FileManagement.Help;
using LoCo.Src.FileManagement.Help.JPG;
using LoCo.Src.Debug;
using YCbCr_type = LoCo.Src.FileManagement.Help.HelpFunctions.YCbCr_type;

namespace LoCo.Src.FileManagement.SaveFormats
{
    internal class SJPG : ISave
    {
        /// <summary>
        /// Edge length of a DCT block. It sets the block grid: a 20 pixel wide image gives
        /// Math.Ceiling(20 / 8.0) = 3 blocks across.
        /// </summary>
        private const int DCT_CAP = 8;
        /// <summary>
        /// Chosen through options.subsample. It decides how Downsampling averages chroma, which
        /// sampling factor goes into the frame header, and in what order Encoding interleaves the
        /// blocks.
        /// </summary>
        public enum chromaSubsampling
        {
            subsample_444,
            subsample_422,
            subsample_420
        }

        /// <summary>
        /// Stages that SaveFile reports. The first value, initialization, is set only in the
        /// constructor and is never reported, which is why GetMaxProgressPoints subtracts one.
        /// </summary>
        private enum progress
        {
            initialization,
            start,
            colorTransform,
            downsampling,
            fdct,
            quantization,
            analyzing,
            encoding,
            done
        }

        public SaveOptions_JPEG options { get; protected set; }
        /// <summary>
        /// Nine enum names minus one gives 8. That equals the number of RaiseProgress(1) calls
        /// SaveFile makes on either DCT path, so a progress bar sized with this value fills
        /// exactly.
        /// </summary>
        override public int GetMaxProgressPoints() { return Enum.GetNames(typeof(progress)).Length-1; }

        private progress currentProgress;
                
        /// <summary>
        /// Gets one entry per source pixel, row by row, during ColorTransform.
        /// </summary>
        private List<YCbCr_pixel> transformedColor;

        /// <summary>
        /// Holds the Y, Cb and Cr planes and their sizes. Downsampling replaces it with a new
        /// instance whose chroma planes are smaller, but for 4:4:4 it keeps this same object.
        /// </summary>
        private JPG_Data data;

        /// <summary>
        /// Used only on the serial path. Each inner list holds the 64 coefficients of one block, in
        /// the order ForwardDCT visits blocks. Quantization clears these lists once it has consumed
        /// them.
        /// </summary>
        private List<List<double>> dct_data_y;
        private List<List<double>> dct_data_Cr;
        private List<List<double>> dct_data_Cb;

        /// <summary>
        /// Quantized blocks of 64 ints, filled by either DCT path. ModifyDCElements rewrites
        /// element 0 of each block in place, FillToRightSize inserts zero blocks into q_data_y, and
        /// Encoding reads blocks by index.
        /// </summary>
        private List<List<int>> q_data_y;
        private List<List<int>> q_data_Cr;
        private List<List<int>> q_data_Cb;

        /// <summary>
        /// Number of 8x8 luma blocks across and down, computed from the pixel size. FillToRightSize
        /// may raise each one by one to make it even, so its value depends on how far SaveFile has
        /// got.
        /// </summary>
        private int width_MCUs, height_MCUs;
        /// <summary>
        /// Running count passed by ref to BinList.WriteToFile during encoding. Afterwards it is the
        /// denominator of test.compressRatio_data.
        /// </summary>
        private long datasize = 0;

        /// <summary>
        /// Used by the parallel path: workers store DCT results here keyed by the global block
        /// counter i, and store quantized blocks in the three per-component dictionaries keyed by
        /// the block's index inside its own component.
        /// </summary>
        private ConcurrentDictionary<int, List<double>> dct_data_cd;
        private ConcurrentDictionary<int, List<int>> q_data_y_cd;
        private ConcurrentDictionary<int, List<int>> q_data_Cb_cd;
        private ConcurrentDictionary<int, List<int>> q_data_Cr_cd;
        /// <summary>
        /// Set to the total block count. Every worker signals it once, and the calling thread waits
        /// on it before reading the dictionaries.
        /// </summary>
        private CountdownEvent waitCountdown;

        /// <summary>
        /// The options argument must actually be a SaveOptions_JPEG, or the cast below throws
        /// InvalidCastException. Nothing is read from the image here; all work is deferred to
        /// SaveFile.
        /// </summary>
        public SJPG(ImageInformation imageInformation, string path, SaveOptions options)
        {
            this.imageInformation = imageInformation;
            this.path = path;
            this.options = (SaveOptions_JPEG)options;

            transformedColor = new List<YCbCr_pixel>();
            // Empty planes sized for DCT_CAP blocks. ColorTransform appends to them.
            data = new JPG_Data(DCT_CAP);

            dct_data_y = new List<List<double>>();
            dct_data_Cb = new List<List<double>>();
            dct_data_Cr = new List<List<double>>();

            q_data_y = new List<List<int>>();
            q_data_Cb = new List<List<int>>();
            q_data_Cr = new List<List<int>>();

            currentProgress = progress.initialization;

            Src.Debug.Log.Add("SaveFile - JPG - SJPG initialized", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Runs the stages in the only order that works, because each stage consumes the fields the
        /// previous one produced. Exceptions from the stages are logged and rethrown by the stages
        /// themselves, so a failure stops the save partway.
        /// </summary>
        public override void SaveFile()
        {
            // Huffman statistics and tables are held through static DHT calls, so they are reset
            // before this save analyses anything.
            DHT.Clear();
            Src.Debug.Log.Add("SaveFile - JPG - Options:"+options.GetName(), Src.Debug.Log.MSG_TYPE.message);
            Stopwatch sw = new Stopwatch();
            sw.Start();
            currentProgress = progress.start;
            if(progressForm != null)
                progressForm.RaiseProgress(1);
            Src.Debug.Log.Add("SaveFile - JPG - Starting SaveFile Method", Src.Debug.Log.MSG_TYPE.message);
            Src.Debug.Log.Add("SaveFile - JPG - Options: " + options.GetName(), Src.Debug.Log.MSG_TYPE.message);
            // imageInformation.data must hold a Bitmap. Both plane sizes start at full resolution,
            // and Downsampling later shrinks size_CbCr for 4:2:2 and 4:2:0.
            bitmap = (Bitmap)imageInformation.data;
            data.size_Y = new Help.Size(imageInformation.general.width, imageInformation.general.height);
            data.size_CbCr = new Help.Size(imageInformation.general.width, imageInformation.general.height);
            Src.Debug.Log.Add("SaveFile - JPG - bitmap extracted from imageInformation", Src.Debug.Log.MSG_TYPE.message);

            // Partial blocks count as whole ones. For a 100 x 50 image this gives 13 x 7 luma
            // blocks.
            width_MCUs = (int)Math.Ceiling((double)imageInformation.general.width / DCT_CAP);
            height_MCUs = (int)Math.Ceiling((double)imageInformation.general.height / DCT_CAP);
            
            currentProgress = progress.colorTransform;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            ColorTransform();
            currentProgress = progress.downsampling;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            Downsampling(options.subsample);
            currentProgress = progress.fdct;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            // Both branches end with q_data_y, q_data_Cb and q_data_Cr filled in the same block
            // order. The parallel branch does not fill the dct_data lists at all.
            if (!options.parallel)
            {
                ForwardDCT();
                currentProgress = progress.quantization;
                if (progressForm != null)
                    progressForm.RaiseProgress(1);
                Quantization();
            }
            else
            {
                Parallel_ForwardDCT_and_Quantization();
                currentProgress = progress.quantization;
                if (progressForm != null)
                {
                    progressForm.RaiseProgress(1);
                }
            }
            // Must run after quantization and before FillToRightSize: it indexes q_data_y with the
            // unpadded width_MCUs, and CreateDHT must collect DC statistics from differences, not
            // from raw DC values.
            ModifyDCElements();
            // Padding comes before CreateDHT so that the zero blocks Encoding will write are also
            // counted in the Huffman statistics.
            FillToRightSize();
            currentProgress = progress.analyzing;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            // When optimal is false no tables are built here. The DHT lookups in WriteHuffmanTable
            // and Code receive options.optimal and use it to pick their tables.
            if (options.optimal)
                CreateDHT();
            currentProgress = progress.encoding;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            SaveToFile();
            currentProgress = progress.done;
            if (progressForm != null)
                progressForm.RaiseProgress(1);
            Src.Debug.Log.Add("SaveFile - JPG - File saved successfully: "+path, Src.Debug.Log.MSG_TYPE.message);
            Src.Debug.Log.Add("SaveFile - JPG - Time elapsed: " + sw.Elapsed, Src.Debug.Log.MSG_TYPE.message);
            // Only filled when a test record is attached. The file has already been closed by
            // SaveToFile, so its length is final.
            if (test != null)
            {
                test.time_save = sw.Elapsed;
                FileInfo fi = new FileInfo(path);
                // Raw size assumes whole bytes per pixel (bitDepth / 8 is integer division). A 100
                // x 50 image at 24 bits gives 100 * 50 * 3 = 15000 bytes; this is divided by the
                // encoded data size counted in datasize.
                long dataSize_before = imageInformation.general.width * imageInformation.general.height*(imageInformation.general.bitDepth / 8);
                test.compressRatio_data = (double)dataSize_before/datasize;
                test.compressRatio_file = (double)imageInformation.general.size / fi.Length;
                test.spaceSavings = (1 - ((double)fi.Length / imageInformation.general.size))*100;
                Src.Debug.Log.Add("SaveFile - JPG - Test Result filled", Src.Debug.Log.MSG_TYPE.message);
            }
            Src.Debug.Log.Add("SaveFile - JPG - Image saved successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Reads every pixel with GetPixel and appends row by row, so sample (x, y) ends up at
        /// index x + y * width in each plane. Downsampling and the block extraction rely on that
        /// layout.
        /// </summary>
        private void ColorTransform()
        {
            Src.Debug.Log.Add("SaveFile - JPG - ColorTransform - Initializing", Src.Debug.Log.MSG_TYPE.message);
            for (int y = 0; y < imageInformation.general.height; y++)
            {
                for (int x = 0; x < imageInformation.general.width; x++)
                {
                    transformedColor.Add(new YCbCr_pixel(YCbCr_conversions.RGBtoYCbCr(bitmap.GetPixel(x, y))));
                    YCbCr_pixel ycrcb = YCbCr_conversions.RGBtoYCbCr(bitmap.GetPixel(x, y));
                    data.Y.Add(ycrcb.Y);
                    data.Cb.Add(ycrcb.Cb);
                    data.Cr.Add(ycrcb.Cr);
                }
            }
            Src.Debug.Log.Add("SaveFile - JPG - ColorTransform - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Averages chroma in place of the full-resolution planes. Luma is passed through by
        /// reference. A value outside the three known modes only logs an error and leaves data at
        /// full resolution; the save then fails later, when WriteStartOfFrame throws for that
        /// value.
        /// </summary>
        private void Downsampling(chromaSubsampling subsample)
        {
            Src.Debug.Log.Add("SaveFile - JPG - Downsampling - Initializing", Src.Debug.Log.MSG_TYPE.message);
            JPG_Data newData = new JPG_Data(DCT_CAP);
            // 4:4:4 keeps the same JPG_Data object, so size_CbCr stays at the full image size.
            if (subsample == chromaSubsampling.subsample_444)
            {
                newData = data;
                Src.Debug.Log.Add("SaveFile - JPG - Downsampling (4:4:4) - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
            }
            else if (subsample == chromaSubsampling.subsample_422)
            {
                newData.size_Y = data.size_Y;
                newData.Y = data.Y;
                // Rounds up so that an odd column keeps a chroma sample: width 5 gives 3 chroma
                // columns, from pixel pairs (0,1), (2,3) and the lone pixel 4.
                newData.size_CbCr.width = (int)Math.Ceiling((double)data.size_Y.width / 2);
                newData.size_CbCr.height = data.size_Y.height;
                for (int y = 0; y < data.size_Y.height; y++)
                {
                    for (int x = 0; x < data.size_Y.width; x += 2)
                    {
                        // Index into the full-resolution plane. When x is the last column of an
                        // odd width, the else branch copies that single sample instead of reading
                        // past the row.
                        int pos = x + y * data.size_Y.width;
                        try
                        {
                            // The integer average truncates before the byte cast: Cb values 200
                            // and 101 give 301 / 2 = 150.
                            if (x + 1 < data.size_Y.width)
                            {
                                newData.Cb.Add((byte)((data.Cb[pos] + data.Cb[pos + 1]) / 2));
                                newData.Cr.Add((byte)((data.Cr[pos] + data.Cr[pos + 1]) / 2));
                            }
                            else
                            {
                                newData.Cb.Add(data.Cb[pos]);
                                newData.Cr.Add(data.Cr[pos]);
                            }
                        }
                        catch(Exception e)
                        {
                            Log.Add(e.ToString(), Log.MSG_TYPE.error);
                            throw e;
                        }
                    }
                }

                data = newData;
                Src.Debug.Log.Add("SaveFile - JPG - Downsampling (4:2:2) - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
            }
            else if (subsample == chromaSubsampling.subsample_420)
            {
                // Both chroma dimensions are halved and rounded up. A 5 x 3 image gives a 3 x 2
                // chroma plane.
                newData.size_Y = data.size_Y;
                newData.Y = data.Y;
                newData.size_CbCr.width = (int)Math.Ceiling((double)data.size_Y.width / 2);
                newData.size_CbCr.height = (int)Math.Ceiling((double)data.size_Y.height / 2);

                for (int y = 0; y < data.size_Y.height; y += 2)
                {
                    for (int x = 0; x < data.size_Y.width; x += 2)
                    {
                        try
                        {
                            // pos_row2 can point past the plane on the last row of an odd height,
                            // but it is read only when y + 1 < height.
                            int pos_row1 = x + y * data.size_Y.width;
                            int pos_row2 = x + (y + 1) * data.size_Y.width;

                            // cb1/cr1 and cb2/cr2 each hold the sum of two samples. A missing
                            // right neighbour is replaced by doubling the sample, and a missing
                            // second row reuses the first row, so the divisor is always 4.
                            int cb1 = 0, cb2 = 0, cr1 = 0, cr2 = 0;

                            //row 1
                            if (x + 1 < data.size_Y.width)
                            {
                                cb1 = data.Cb[pos_row1] + data.Cb[pos_row1 + 1];
                                cr1 = data.Cr[pos_row1] + data.Cr[pos_row1 + 1];
                            }
                            else
                            {
                                cb1 = 2 * data.Cb[pos_row1];
                                cr1 = 2 * data.Cr[pos_row1];
                            }

                            //row2
                            if (y + 1 < data.size_Y.height)
                            {
                                if (x + 1 < data.size_Y.width)
                                {
                                    cb2 = data.Cb[pos_row2] + data.Cb[pos_row2 + 1];
                                    cr2 = data.Cr[pos_row2] + data.Cr[pos_row2 + 1];
                                }
                                else
                                {
                                    cb2 = 2 * data.Cb[pos_row2];
                                    cr2 = 2 * data.Cr[pos_row2];
                                }
                            }
                            else
                            {
                                if (x + 1 < data.size_Y.width)
                                {
                                    cb2 = data.Cb[pos_row1] + data.Cb[pos_row1 + 1];
                                    cr2 = data.Cr[pos_row1] + data.Cr[pos_row1 + 1];
                                }
                                else
                                {
                                    cb2 = 2 * data.Cb[pos_row1];
                                    cr2 = 2 * data.Cr[pos_row1];
                                }
                            }
                            // Example: samples 10, 20, 30 and 41 give (30 + 71) / 4 = 25,
                            // truncated. For an edge pixel with no neighbours, 4 * c / 4 returns c
                            // unchanged.
                            newData.Cb.Add((byte)((cb1 + cb2) / 4));
                            newData.Cr.Add((byte)((cr1 + cr2) / 4));
                        }
                        catch(Exception e)
                        {
                            Log.Add(e.ToString(), Log.MSG_TYPE.error);
                            throw e;
                        }
                    }
                }

                data = newData;
                Src.Debug.Log.Add("SaveFile - JPG - Downsampling (4:2:0) - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
            }
            else
            {
                Src.Debug.Log.Add("SaveFile - JPG - Downsampling - Wrong subsampling version", Src.Debug.Log.MSG_TYPE.error);
            }
        }

        /// <summary>
        /// Starts one BackgroundWorker per block, first for the DCT and then for quantization, and
        /// uses waitCountdown as the barrier between the two passes and before the results are
        /// gathered. A block's position in the component loops gives the same counter i in both
        /// passes, which is how each quantization job finds its DCT result.
        /// </summary>
        private void Parallel_ForwardDCT_and_Quantization()
        {
            Src.Debug.Log.Add("SaveFile - JPG - Paralllel Forward DCT - Initializing", Src.Debug.Log.MSG_TYPE.message);

            List<BackgroundWorker> workers = new List<BackgroundWorker>();
            q_data_y_cd = new ConcurrentDictionary<int, List<int>>();
            q_data_Cb_cd = new ConcurrentDictionary<int, List<int>>();
            q_data_Cr_cd = new ConcurrentDictionary<int, List<int>>();

            dct_data_cd = new ConcurrentDictionary<int, List<double>>();
            
            int width, height;
            // The total counts the Y blocks plus twice the Cb blocks. This relies on Cr having the
            // same block grid as Cb, which holds because Downsampling builds both chroma planes
            // together.
            data.GetWidthHeight_matrix(out width, out height,HelpFunctions.YCbCr_type.Y);
            int number_of_MCUs = width*height;
            data.GetWidthHeight_matrix(out width, out height, YCbCr_type.Cb);
            number_of_MCUs += 2 * (width * height);
            
            // The countdown must equal the number of workers started in each pass. If a worker
            // never signals, Wait below does not return.
            waitCountdown = new CountdownEvent(number_of_MCUs);
            int i = 0;
            try
            {
                // type_int runs over 0..2 and is cast to YCbCr_type, giving three component
                // passes. i keeps increasing across all three, so every block gets a unique key in
                // dct_data_cd.
                for (int type_int = 0; type_int < 3; type_int++)
                {
                    data.GetWidthHeight_matrix(out width, out height, (YCbCr_type)type_int);
                    for (int y = 0; y < height; y++)
                    {
                        for (int x = 0; x < width; x++)
                        {
                            int pos = x + y * width;
                            BackgroundWorker bw = new BackgroundWorker();
                            bw.DoWork += new DoWorkEventHandler(Bw_DCT_2D);
                            workers.Add(bw);
                            // GetMatrix is called here on the calling thread. Each worker
                            // therefore receives its own sample list and only ever reads that
                            // list.
                            ParallelData parallelData = new ParallelData(pos, i, (YCbCr_type)type_int, this.data.GetMatrix(x, y, (YCbCr_type)type_int));
                            bw.RunWorkerAsync(parallelData);
                            i++;
                        }
                    }
                }
                waitCountdown.Wait();
                Src.Debug.Log.Add("SaveFile - JPG - Paralllel Forward DCT - Done", Src.Debug.Log.MSG_TYPE.message);
                // Reset sets the count back to its initial value, the same block total, so the
                // countdown can gate the quantization pass.
                waitCountdown.Reset();
                Src.Debug.Log.Add("SaveFile - JPG - Paralllel Quantization - Initializing", Src.Debug.Log.MSG_TYPE.message);
                i = 0;
                for (int type_int = 0; type_int < 3; type_int++)
                {
                    data.GetWidthHeight_matrix(out width, out height, (YCbCr_type)type_int);
                    for (int y = 0; y < height; y++)
                    {
                        for (int x = 0; x < width; x++)
                        {
                            int pos = x + y * width;
                            BackgroundWorker bw = new BackgroundWorker();
                            bw.DoWork += new DoWorkEventHandler(Bw_Quantization);
                            workers.Add(bw);
                            // Each job carries a reference to its coefficient list. That is why
                            // clearing dct_data_cd below, before the wait, does not take data away
                            // from workers that are still running.
                            ParallelData parallelData = new ParallelData(pos, i, (YCbCr_type)type_int, dct_data_cd[i]);
                            bw.RunWorkerAsync(parallelData);
                            i++;
                        }
                    }
                }
                dct_data_cd.Clear();
                waitCountdown.Wait();
                // pos = x + y * width takes every value from 0 to Count - 1 exactly once per
                // component, so reading keys in ascending order rebuilds the lists in the serial
                // path's block order.
                for (int g = 0; g < q_data_Cb_cd.Count; g++)
                {
                    q_data_Cb.Add(q_data_Cb_cd[g]);
                }
                for (int g = 0; g < q_data_Cr_cd.Count; g++)
                {
                    q_data_Cr.Add(q_data_Cr_cd[g]);
                }
                for (int g = 0; g < q_data_y_cd.Count; g++)
                {
                    q_data_y.Add(q_data_y_cd[g]);
                }
                q_data_y_cd.Clear();
                q_data_Cb_cd.Clear();
                q_data_Cr_cd.Clear();

                Src.Debug.Log.Add("SaveFile - JPG - Paralllel Quantization - Done", Src.Debug.Log.MSG_TYPE.message);
            }
            catch (Exception e)
            {
                Log.Add("SaveFile - JPG - Parallel Forward DCT & Quantization - " + e.ToString(), Log.MSG_TYPE.error);
                throw e;
            }
            Src.Debug.Log.Add("SaveFile - JPG - Parallel Forward DCT & Quantization - Finished successfully", Src.Debug.Log.MSG_TYPE.message);

        }

        /// <summary>
        /// Worker-thread version of DCT_2D with the same arithmetic. It stores its result under the
        /// job's global counter i and only then signals, so the waiting thread never looks for a
        /// key that has not been added.
        /// </summary>
        private void Bw_DCT_2D(object sender, DoWorkEventArgs e)
        {
            ParallelData orig = e.Argument as ParallelData;
            List<int> data = orig.int_data;
            List<double> coefficients = new List<double>(new double[64]);
            
            for (int v = 0; v < 8; v++)
            {
                for (int u = 0; u < 8; u++)
                {
                    int posVU = u + v * 8;
                    double uValue = u == 0 ? Math.Sqrt(0.125) : Math.Sqrt(0.25);
                    double vValue = v == 0 ? Math.Sqrt(0.125) : Math.Sqrt(0.25);
                    double table_sum = 0.0;
                    for (int j = 0; j < 8; j++)
                    {
                        double row_sum = 0.0;
                        for (int i = 0; i < 8; i++)
                        {
                            double cos_u = Math.Cos(Math.PI * u * (2 * i + 1) / 16);
                            double cos_v = Math.Cos(Math.PI * v * (2 * j + 1) / 16);
                            int posIJ = i + j * 8;
                            row_sum += data[posIJ] * cos_u * cos_v;
                        }
                        table_sum += row_sum;
                    }
                    coefficients[posVU] = uValue * vValue * table_sum;
                }
            }
            // TryAdd cannot collide here, because every job has a distinct i.
            dct_data_cd.TryAdd(orig.i, coefficients);
            waitCountdown.Signal();
        }
        /// <summary>
        /// Quantizes one block on a worker thread and files the result under the block's index
        /// within its component, which matches the ascending-key gathering loops.
        /// </summary>
        private void Bw_Quantization(object sender, DoWorkEventArgs e)
        {
            ParallelData orig = e.Argument as ParallelData;
            // Cb and Cr use the chroma table and everything else uses the luma table; the third
            // argument of GetQ_data is true for luma.
            bool chroma = orig.type == HelpFunctions.YCbCr_type.Cb || orig.type == HelpFunctions.YCbCr_type.Cr;
            List<int> qtable = QuantizationTables.GetQ_data(orig.double_data, options.qtype, !chroma);
            switch (orig.type)
            {
                case HelpFunctions.YCbCr_type.Cb:
                    q_data_Cb_cd.TryAdd(orig.pos, qtable);
                    break;
                case HelpFunctions.YCbCr_type.Cr:
                    q_data_Cr_cd.TryAdd(orig.pos, qtable);
                    break;
                case HelpFunctions.YCbCr_type.Y:
                default:
                    q_data_y_cd.TryAdd(orig.pos, qtable);
                    break;
            }
            waitCountdown.Signal();
        }

        /// <summary>
        /// Serial DCT. Components are visited in type_int order and blocks row by row inside each
        /// component, and every result is appended to that component's list, giving the order
        /// Quantization and Encoding expect.
        /// </summary>
        private void ForwardDCT()
        {
            Src.Debug.Log.Add("SaveFile - JPG - Forward DCT - Initializing", Src.Debug.Log.MSG_TYPE.message);
            try
            {
                for (int type_int = 0; type_int < 3; type_int++)
                {
                    int width, height;
                    data.GetWidthHeight_matrix(out width, out height, (YCbCr_type)type_int);
                    for (int y = 0; y < height; y++)
                    {
                        for (int x = 0; x < width; x++)
                        {
                            switch ((YCbCr_type)type_int)
                            {
                                case HelpFunctions.YCbCr_type.Y:
                                    {
                                        dct_data_y.Add(DCT_2D(data.GetMatrix(x, y, (YCbCr_type)type_int)));
                                        break;
                                    }
                                case HelpFunctions.YCbCr_type.Cb:
                                    {
                                        dct_data_Cb.Add(DCT_2D(data.GetMatrix(x, y, (YCbCr_type)type_int)));
                                        break;
                                    }
                                case HelpFunctions.YCbCr_type.Cr:
                                    {
                                        dct_data_Cr.Add(DCT_2D(data.GetMatrix(x, y, (YCbCr_type)type_int)));
                                        break;
                                    }
                            }
                           
                            
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Log.Add("SaveFile - JPG - Forward DCT - "+e.ToString(), Log.MSG_TYPE.error);
                throw e;
            }
            Src.Debug.Log.Add("SaveFile - JPG - Forward DCT - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Direct 2D DCT-II over a row-major 8x8 block: F(u,v) = C(u)C(v) times the sum over i,j of
        /// f(i,j)·cos((2i+1)uπ/16)·cos((2j+1)vπ/16), with C(0) = √(1/8) and C(k) = 1/2 otherwise. A
        /// flat block where every sample is c gives DC = (1/8)·64·c = 8c and all AC terms 0.
        /// </summary>
        private List<double> DCT_2D(List<int> data)
        {
            List<double> coefficients = new List<double>(new double[64]);

            for (int v = 0; v < 8; v++)
            {
                for (int u = 0; u < 8; u++)
                {
                    int posVU = u + v * 8;
                    double uValue = u == 0 ? Math.Sqrt(0.125) : Math.Sqrt(0.25);
                    double vValue = v == 0 ? Math.Sqrt(0.125) : Math.Sqrt(0.25);
                    double table_sum = 0.0;
                    for (int j = 0; j < 8; j++)
                    {
                        double row_sum = 0.0;
                        for (int i = 0; i < 8; i++)
                        {
                            double cos_u = Math.Cos(Math.PI * u * (2 * i + 1) / 16);
                            double cos_v = Math.Cos(Math.PI * v * (2 * j + 1) / 16);
                            int posIJ = i + j * 8;
                            row_sum += data[posIJ] * cos_u * cos_v;
                        }
                        table_sum += row_sum;
                    }
                    // The result is stored row-major with u as the column, the same layout as the
                    // input, so the DC term lands at index 0.
                    coefficients[posVU] = uValue * vValue * table_sum;
                }
            }
            return coefficients;
        }

        /// <summary>
        /// Quantizes every stored block with the table chosen by options.qtype. Luma blocks pass
        /// true and chroma blocks pass false, matching table ids 0 and 1 written by WriteQTables.
        /// </summary>
        private void Quantization()
        {
            Src.Debug.Log.Add("SaveFile - JPG - Quantization - Initializing", Src.Debug.Log.MSG_TYPE.message);

            foreach (List<double> dct_data in dct_data_y)
            {
                q_data_y.Add(QuantizationTables.GetQ_data(dct_data, options.qtype, true));
            }
            foreach (List<double> dct_data in dct_data_Cb)
            {
                q_data_Cb.Add(QuantizationTables.GetQ_data(dct_data, options.qtype, false));
            }
            foreach (List<double> dct_data in dct_data_Cr)
            {
                q_data_Cr.Add(QuantizationTables.GetQ_data(dct_data, options.qtype, false));
            }

            // The coefficients are no longer needed once the quantized copies exist.
            dct_data_y.Clear();
            dct_data_Cb.Clear();
            dct_data_Cr.Clear();

            Src.Debug.Log.Add("SaveFile - JPG - Quantization - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Replaces each block's DC coefficient with its difference from the previous block's
        /// original DC, in the same block order Encoding writes. Chroma blocks are differenced
        /// within their own component (Cb against Cb, Cr against Cr).
        /// </summary>
        private void ModifyDCElements()
        {
            Src.Debug.Log.Add("SaveFile - JPG - Computing DC values - Initializing", Src.Debug.Log.MSG_TYPE.message);
            // With 4:2:0, Encoding writes luma blocks in 2x2 groups, so the prediction chain has
            // to follow that order rather than plain row order.
            if (options.subsample == chromaSubsampling.subsample_420)
            {
                // lastVal carries the previous block's undifferenced DC across groups. For DCs 50,
                // 52 and 49 in encoding order, the stored values become 50, 2 and -3.
                int lastVal = 0;
                for (int y = 0; y < height_MCUs; y += 2)
                {
                    for (int x = 0; x < width_MCUs; x += 2)
                    {
                        for (int i = 0; i < 4; i++)
                        {
                            // Cases 0 to 3 select top-left, top-right, bottom-left and
                            // bottom-right of the group. A neighbour that falls outside the
                            // unpadded grid is skipped, so it does not break the chain.
                            int pos = 0;
                            bool nothing=false;
                            switch (i)
                            {
                                case 0:
                                    pos = x + y * width_MCUs;
                                    break;
                                case 1:
                                    if (x + 1 < width_MCUs)
                                        pos = x + 1 + y * width_MCUs;
                                    else
                                        nothing = true;
                                    break;
                                case 2:
                                    if (y + 1 < height_MCUs)
                                        pos = x + (y + 1) * width_MCUs;
                                    else
                                        nothing = true;
                                    break;
                                case 3:
                                    if(y+1 < height_MCUs && x+1<width_MCUs)
                                        pos = x+1 + (y + 1) * width_MCUs;
                                    else
                                        nothing = true;
                                    break;
                                default:
                                    nothing = true;
                                    break;
                            }
                            if (!nothing)
                            {
                                int temp_i = lastVal;
                                lastVal = q_data_y[pos][0];
                                q_data_y[pos][0] -= temp_i;
                            }
                        }
                    }
                }
            }
            else
            {
                // For 4:4:4 and 4:2:2 the encoding order of luma blocks is plain row order. The
                // loop runs backwards so each subtraction still sees its predecessor's original
                // value: 50, 52, 49 becomes 50, 2, -3. The first block keeps its DC unchanged.
                for (int i = q_data_y.Count - 1; i > 0; i--)
                {
                    q_data_y[i][0] -= q_data_y[i-1][0];
                }
            }
            // Cb and Cr are differenced in the same loop, so both lists are assumed to hold the
            // same number of blocks.
            for (int i = q_data_Cb.Count - 1; i > 0; i--)
            {
                q_data_Cb[i][0] -= q_data_Cb[i - 1][0];
                q_data_Cr[i][0] -= q_data_Cr[i - 1][0];
            }
            Src.Debug.Log.Add("SaveFile - JPG - Computing DC values - Finished succesfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Writes the segments in file order: SOI and APP0, two DQT, SOF0, four DHT, SOS, the scan,
        /// and finally the end marker. FileMode.Create truncates an existing file. On any exception
        /// the writer is closed and the exception is rethrown.
        /// </summary>
        private void SaveToFile()
        {
            Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Initializing", Src.Debug.Log.MSG_TYPE.message);
            BinaryWriter file = new BinaryWriter(File.Open(path, FileMode.Create));
            try
            {
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Writing Header", Src.Debug.Log.MSG_TYPE.message);
                CreateHeader(file);
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Writing Quantization Tables", Src.Debug.Log.MSG_TYPE.message);
                WriteQTables(file);
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Writing Start of Frame", Src.Debug.Log.MSG_TYPE.message);
                WriteStartOfFrame(file);
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Writing Huffman Tables", Src.Debug.Log.MSG_TYPE.message);
                WriteHuffmanTable(file);
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Writing Start of Scan", Src.Debug.Log.MSG_TYPE.message);
                WriteStartOfScan(file);
                Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Encoding & writing data", Src.Debug.Log.MSG_TYPE.message);
                Encoding(file);
                // The scan's last bits have been flushed by the final Code call (last = true), so
                // the end marker starts on a byte boundary.
                file.Write(new ByteArray(2, 0xFFD9).value);
                file.Close();
            }
            catch (Exception e)
            {
                Log.Add("Error appeared: "+e.ToString(), Log.MSG_TYPE.error);
                // Closes the partly written file before rethrowing, so the handle is not left
                // open.
                file.Close();
                throw e;
            }
            Src.Debug.Log.Add("SaveFile - JPG - SaveToFile - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Writes the start-of-image marker and an APP0 segment whose fields come from the
        /// constants below.
        /// </summary>
        private void CreateHeader(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - CreateHeader - Initializing", Src.Debug.Log.MSG_TYPE.message);
            ByteArray FF_D8           = new ByteArray(2, 0xFFD8);
            ByteArray tag_APP0        = new ByteArray(2, 0xFFe0);
            ByteArray lenghtOfData    = new ByteArray(2);//depends on wether a thumbnail is applied or not
            ByteArray identifier      = new ByteArray(5, 0x4A46494600);
            ByteArray JFIFversion     = new ByteArray(2, 0x0102);
            ByteArray densityPerUnit  = new ByteArray(1, 1);
            ByteArray Xdensity        = new ByteArray(2, 96);
            ByteArray Ydensity        = new ByteArray(2, 96);
            ByteArray Xthumbnail      = new ByteArray(1);     //not stored -> 0
            ByteArray Ythumbnail      = new ByteArray(1);     //not stored -> 0
            // Both thumbnail sizes are 0, so the length is 2 length bytes plus 14 field bytes (5 +
            // 2 + 1 + 2 + 2 + 1 + 1) = 16. A thumbnail would add 3 bytes per pixel.
            if (Xthumbnail.GetValue_uint() > 0 && Ythumbnail.GetValue_uint() > 0)
                lenghtOfData.SetValue((ulong)(2 + 14 + 3 * (Xthumbnail.GetValue_uint() * Ythumbnail.GetValue_uint())));
            else
                lenghtOfData.SetValue((ulong)(2 + 14));

            file.Write(FF_D8.value);
            file.Write(tag_APP0.value);
            file.Write(lenghtOfData.value);
            file.Write(identifier.value);
            file.Write(JFIFversion.value);
            file.Write(densityPerUnit.value);
            file.Write(Xdensity.value);
            file.Write(Ydensity.value);
            file.Write(Xthumbnail.value);
            file.Write(Ythumbnail.value);

            Src.Debug.Log.Add("SaveFile - JPG - CreateHeader - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Writes two DQT segments, one for luma and one for chroma, each taken from options.qtype
        /// and emitted in zigzag order.
        /// </summary>
        private void WriteQTables(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - WriteQTables - Initializing", Src.Debug.Log.MSG_TYPE.message);
            ByteArray tag =        new ByteArray(2, 0xFFDB);
            // 0x43 = 67 = 2 length bytes + 1 precision/id byte + 64 one-byte entries.
            ByteArray lenght =     new ByteArray(2, 0x43);
            // The low nibble is the table id referenced by the frame header: 0 for luma, 1 for
            // chroma. A high nibble of 0 means 8-bit entries.
            ByteArray firstBits =  new ByteArray(1, 0x00);
            ByteArray secondBits = new ByteArray(1, 0x01);

            file.Write(tag.value);
            file.Write(lenght.value);
            file.Write(firstBits.value);
            ByteArray tmp;
            foreach(int el in HelpFunctions.GetZigZagFrom_8x8(QuantizationTables.GetQTable(options.qtype, true)))
            {
                tmp = new ByteArray(1, (ulong)el);
                file.Write(tmp.value);
            }
            file.Write(tag.value);
            file.Write(lenght.value);
            file.Write(secondBits.value);
            foreach (int el in HelpFunctions.GetZigZagFrom_8x8(QuantizationTables.GetQTable(options.qtype, false)))
            {
                tmp = new ByteArray(1, (ulong)el);
                file.Write(tmp.value);
            }

            Src.Debug.Log.Add("SaveFile - JPG - WriteQTables - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Writes an SOF0 frame header for three components: Y (id 1, table 0) and Cb and Cr (ids 2
        /// and 3, table 1).
        /// </summary>
        private void WriteStartOfFrame(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - WriteStartOfFrame - Initializing", Src.Debug.Log.MSG_TYPE.message);
            int nmb_comp = 3;
            ByteArray SOF_tag =         new ByteArray(2, 0xFFC0);
            // 8 fixed bytes + 3 bytes per component = 17.
            ByteArray data_lenght =     new ByteArray(2, 0x0008 + 3 * (ulong)nmb_comp);
            ByteArray sample_precision= new ByteArray(1, 0x08);
            ByteArray IMG_height =      new ByteArray(2, (ulong)imageInformation.general.height);
            ByteArray IMG_width =       new ByteArray(2, (ulong)imageInformation.general.width);
            ByteArray number_of_Comps = new ByteArray(1, (ulong)nmb_comp);

            ByteArray componentID =     new ByteArray(1, 0x01);
            ByteArray sampling_Factor;
            // Horizontal factor in the high nibble, vertical in the low. Luma gets 1x1, 2x1 or 2x2
            // to match how many luma blocks Encoding puts in each MCU, while chroma stays 1x1 in
            // every mode.
            switch (options.subsample)
            {
                case chromaSubsampling.subsample_444:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                case chromaSubsampling.subsample_422:
                    sampling_Factor = new ByteArray(1, 0x21);
                    break;
                case chromaSubsampling.subsample_420:
                    sampling_Factor = new ByteArray(1, 0x22);
                    break;
                default:
                    throw new ArgumentOutOfRangeException("Wrong subsample");
            }
            ByteArray Quantiziation_table_nr = new ByteArray(1, 0x00);

            file.Write(SOF_tag.value);
            file.Write(data_lenght.value);
            file.Write(sample_precision.value);
            file.Write(IMG_height.value);
            file.Write(IMG_width.value);
            file.Write(number_of_Comps.value);
            file.Write(componentID.value);
            file.Write(sampling_Factor.value);
            file.Write(Quantiziation_table_nr.value);

            // Every branch below writes 0x11. They only differ from the luma case in that chroma
            // is never sampled above 1x1.
            componentID = new ByteArray(1, 0x02);
            switch (options.subsample)
            {
                case chromaSubsampling.subsample_444:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                case chromaSubsampling.subsample_422:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                case chromaSubsampling.subsample_420:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                default:
                    throw new ArgumentOutOfRangeException("Wrong subsample");
            }
            Quantiziation_table_nr = new ByteArray(1, 0x01);
            file.Write(componentID.value);
            file.Write(sampling_Factor.value);
            file.Write(Quantiziation_table_nr.value);

            componentID = new ByteArray(1, 0x03);
            switch (options.subsample)
            {
                case chromaSubsampling.subsample_444:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                case chromaSubsampling.subsample_422:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                case chromaSubsampling.subsample_420:
                    sampling_Factor = new ByteArray(1, 0x11);
                    break;
                default:
                    throw new ArgumentOutOfRangeException("Wrong subsample");
            }
            Quantiziation_table_nr = new ByteArray(1, 0x01);
            file.Write(componentID.value);
            file.Write(sampling_Factor.value);
            file.Write(Quantiziation_table_nr.value);
            Src.Debug.Log.Add("SaveFile - JPG - WriteStartOfFrame - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Writes four DHT segments: DC luma, AC luma, DC chroma and AC chroma. The class/id byte
        /// has the class in its high nibble (0 for DC, 1 for AC) and the table id in its low nibble
        /// (0 for luma, 1 for chroma), as referenced by the scan header.
        /// </summary>
        private void WriteHuffmanTable(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - WriteHuffmanTable - Initializing", Src.Debug.Log.MSG_TYPE.message);
            ByteArray DHT_tag =   new ByteArray(2, 0xFFC4);
            ByteArray data_lenght;
            //first DHT
            ByteArray huff1_classID = new ByteArray(1, 0x00);
            // 19 = 2 length bytes + 1 class/id byte + 16 code-length counts. GetDHTsize supplies
            // the number of symbol bytes that follow.
            int huff1_size = 19 + DHT.GetDHTsize(DHT.dhtType.DC_luminance, options.optimal);
            data_lenght = new ByteArray(2, (ulong)huff1_size);
            file.Write(DHT_tag.value);
            file.Write(data_lenght.value);
            file.Write(huff1_classID.value);
            WriteDHT(file, DHT.dhtType.DC_luminance);

            //second DHT
            huff1_classID = new ByteArray(1, 0x10);
            huff1_size = 19+DHT.GetDHTsize(DHT.dhtType.AC_luminance, options.optimal);
            data_lenght = new ByteArray(2, (ulong)huff1_size);
            file.Write(DHT_tag.value);
            file.Write(data_lenght.value);
            file.Write(huff1_classID.value);
            WriteDHT(file, DHT.dhtType.AC_luminance);

            //third DHT
            huff1_classID = new ByteArray(1, 0x01);
            huff1_size = 19 + DHT.GetDHTsize(DHT.dhtType.DC_chrominance, options.optimal);
            data_lenght = new ByteArray(2, (ulong)huff1_size);
            file.Write(DHT_tag.value);
            file.Write(data_lenght.value);
            file.Write(huff1_classID.value);
            WriteDHT(file, DHT.dhtType.DC_chrominance);

            //fourth DHT
            huff1_classID = new ByteArray(1, 0x11);
            huff1_size = 19 + DHT.GetDHTsize(DHT.dhtType.AC_chrominance, options.optimal);
            data_lenght = new ByteArray(2, (ulong)huff1_size);
            file.Write(DHT_tag.value);
            file.Write(data_lenght.value);
            file.Write(huff1_classID.value);
            WriteDHT(file, DHT.dhtType.AC_chrominance);
            Src.Debug.Log.Add("SaveFile - JPG - WriteHuffmanTable - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Each entry i of the list holds the symbols whose codes are i + 1 bits long. Sixteen
        /// count bytes are written first, with 0 for lengths the list does not reach, and then
        /// every symbol in length order.
        /// </summary>
        private void WriteDHT(BinaryWriter file, DHT.dhtType type)
        {
            List<List<byte>> list = DHT.GetDHT(type, options.optimal);
            for (int i = 0; i < 16; i++)
            {
                ByteArray val;
                if (i < list.Count)
                    val = new ByteArray(1, (ulong)list[i].Count);
                else
                    val = new ByteArray(1, 0x0000);
                file.Write(val.value);
            }
            //write values
            foreach (List<byte> element in list)
            {
                foreach (byte val in element)
                {
                    file.Write(val);
                }
                    
            }
        }

        /// <summary>
        /// Writes the scan header that ties each component to its Huffman tables, then leaves the
        /// writer positioned for the entropy-coded data.
        /// </summary>
        private void WriteStartOfScan(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - WriteStartOfScan - Initializing", Src.Debug.Log.MSG_TYPE.message);
            int nmb_comp = 3;
            ByteArray SOS_tag =     new ByteArray(2, 0xFFDA);
            // 6 fixed bytes + 2 per component = 12.
            ByteArray data_length = new ByteArray(2, (ulong)(0x0006 + 0x0002 * nmb_comp));
            ByteArray number_comp = new ByteArray(1, (ulong)nmb_comp);
            ByteArray comp1_id =    new ByteArray(1, 0x01);
            ByteArray comp1_tables =new ByteArray(1, 0x00);
            ByteArray comp2_id=     new ByteArray(1, 0x02);
            // High nibble = DC table id, low nibble = AC table id. Y uses 0/0 and both chroma
            // components use 1/1.
            ByteArray comp2_tables= new ByteArray(1, 0x11);
            ByteArray comp3_id=     new ByteArray(1, 0x03);
            ByteArray comp3_tables =new ByteArray(1, 0x11);
            // Spectral selection 0..63 with no successive approximation, so the whole block is
            // sent in this single scan.
            ByteArray ss =          new ByteArray(1, 0x00);
            ByteArray se =          new ByteArray(1, 0x3F);
            ByteArray ahal=         new ByteArray(1, 0x00);

            file.Write(SOS_tag.value);
            file.Write(data_length.value);
            file.Write(number_comp.value);
            file.Write(comp1_id.value);
            file.Write(comp1_tables.value);
            file.Write(comp2_id.value);
            file.Write(comp2_tables.value);
            file.Write(comp3_id.value);
            file.Write(comp3_tables.value);
            file.Write(ss.value);
            file.Write(se.value);
            file.Write(ahal.value);
            Src.Debug.Log.Add("SaveFile - JPG - WriteStartOfScan - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Pads q_data_y with all-zero blocks so the luma grid has an even width (4:2:2) or an even
        /// width and height (4:2:0), because Encoding reads pos + 1 and the next row for every MCU.
        /// The rows are walked bottom-up so that an insert never shifts rows that have not been
        /// handled yet.
        /// </summary>
        private void FillToRightSize()
        {
            Src.Debug.Log.Add("SaveFile - JPG - FillToRightSize - Initializing", Src.Debug.Log.MSG_TYPE.message);
            switch (options.subsample)
            {
                case chromaSubsampling.subsample_444:
                    break;
                case chromaSubsampling.subsample_422:
                    {
                        bool hasAdjustedWidth;
                        // 4:4:4 needs no padding because each MCU holds one luma block. An even
                        // width needs none either.
                        if (width_MCUs % 2 != 0)
                        {
                            width_MCUs++;
                            hasAdjustedWidth = true;
                        }
                        else
                            break;
                        // Only x = width_MCUs - 1 does anything, once per row. Example: an old
                        // width of 3 with 2 rows (6 blocks). Row 1 appends at index 6, then row 0
                        // inserts at 3 + 0 * 3 = 3, giving rows [0 1 2 Z] [3 4 5 Z].
                        for (int y = height_MCUs - 1; y >= 0; y--)
                        {
                            for (int x = 0; x < width_MCUs; x++)
                            {
                                // pos is computed in the old, unpadded layout: (width_MCUs - 1) +
                                // y * oldWidth is the start of row y + 1 there, so inserting at
                                // that position puts the zero block at the end of row y.
                                int pos = x + y * (hasAdjustedWidth ? width_MCUs - 1 : width_MCUs);
                                if (x == width_MCUs - 1)
                                {
                                    if (hasAdjustedWidth)
                                    {
                                        if (y != height_MCUs - 1)
                                            q_data_y.Insert(pos, new List<int>(new int[64]));
                                        else
                                            q_data_y.Add(new List<int>(new int[64]));
                                    }
                                }
                            }
                        }
                        break;
                    }
                case chromaSubsampling.subsample_420:
                    // A zero block has DC 0 and DC difference 0, so adding it after
                    // ModifyDCElements leaves the decoder's running DC prediction the same as it
                    // was before the pad.
                    if (width_MCUs % 2 == 0 && height_MCUs % 2 == 0)
                        break;
                    else
                    {
                        bool hasAdjustedWidth=false, hasAdjustedHeight=false;
                        if (width_MCUs % 2 != 0)
                        {
                            width_MCUs++;
                            hasAdjustedWidth = true;
                        }
                        if (height_MCUs% 2 != 0)
                        {
                            height_MCUs++;
                            hasAdjustedHeight = true;
                        }
                        // Example with an odd width and height: 3 x 3 = 9 blocks becomes 4 x 4.
                        // The new bottom row appends four zero blocks (13), then rows 2, 1 and 0
                        // insert at 9, 6 and 3, giving 16 blocks.
                        for (int y = height_MCUs - 1; y >= 0; y--)
                        {
                            for (int x = 0; x < width_MCUs; x++)
                            {
                                // As in the 4:2:2 case, pos uses the old width when the width
                                // grew, so each insert lands at the end of row y in the new
                                // layout.
                                int pos = x + y * (hasAdjustedWidth ? width_MCUs - 1 : width_MCUs);
                                if (x == width_MCUs - 1 || y==height_MCUs-1)
                                {
                                    if (y != height_MCUs - 1)
                                    {
                                        if (hasAdjustedWidth)
                                            q_data_y.Insert(pos, new List<int>(new int[64]));
                                    }
                                    else
                                    {
                                        // On the bottom row every column appends a block. When the
                                        // height was odd, this creates the whole new zero row that
                                        // Encoding reads as second_row.
                                        if(hasAdjustedHeight || hasAdjustedWidth)
                                            q_data_y.Add(new List<int>(new int[64]));
                                    }
                                }
                            }
                        }
                        break;
                    }
            }
            Src.Debug.Log.Add("SaveFile - JPG - FillToRightSize - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Builds Huffman tables from the actual quantized data. Cb and Cr are both analysed into
        /// the chroma types, because they share one DC and one AC table. All statistics are
        /// collected before any table is built.
        /// </summary>
        private void CreateDHT()
        {
            //DC First
            Src.Debug.Log.Add("SaveFile - JPG - CreateDHT (optimal JPEG) - Initializing", Src.Debug.Log.MSG_TYPE.message);
            DHT.Analyze(q_data_y, DHT.dhtType.DC_luminance);
            DHT.Analyze(q_data_y, DHT.dhtType.AC_luminance);
            DHT.Analyze(q_data_Cb, DHT.dhtType.DC_chrominance);
            DHT.Analyze(q_data_Cr, DHT.dhtType.DC_chrominance);
            DHT.Analyze(q_data_Cb, DHT.dhtType.AC_chrominance);
            DHT.Analyze(q_data_Cr, DHT.dhtType.AC_chrominance);

            // Tables are built only after all counts are in. The writer and Code then look them up
            // with options.optimal set.
            DHT.CreateDHT(DHT.dhtType.DC_luminance);
            DHT.CreateDHT(DHT.dhtType.AC_luminance);
            DHT.CreateDHT(DHT.dhtType.DC_chrominance);
            DHT.CreateDHT(DHT.dhtType.AC_chrominance);
            Src.Debug.Log.Add("SaveFile - JPG - CreateDHT (optimal JPEG) - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Emits every MCU in interleaved order: one Y, Cb and Cr block for 4:4:4; two side-by-side
        /// Y blocks then Cb and Cr for 4:2:2; four Y blocks (top-left, top-right, bottom-left,
        /// bottom-right) then Cb and Cr for 4:2:0. The bits from each block are threaded through
        /// overflow into the next call.
        /// </summary>
        private void Encoding(BinaryWriter file)
        {
            Src.Debug.Log.Add("SaveFile - JPG - Encoding - Initializing", Src.Debug.Log.MSG_TYPE.message);
            // Bits left over from the previous block, carried into the next Code call so blocks
            // pack together without byte alignment.
            BinList overflow = new BinList();
            List<int> zigzag;
            bool luminance=true;
            int int_pos=0;
            switch (options.subsample)
            {
                case chromaSubsampling.subsample_444:
                    for (int y = 0; y < height_MCUs; y++)
                    {
                        for (int x = 0; x < width_MCUs; x++)
                        {
                            luminance = true;
                            int pos = x + y * width_MCUs;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[pos]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            luminance = false;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cb[pos]);
                            overflow = Code(zigzag, file, overflow,luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cr[pos]);
                            // Only the last Cr block passes last = true, telling WriteToFile to
                            // flush its remaining bits.
                            overflow = Code(zigzag, file, overflow,luminance,pos == q_data_Cb.Count-1);
                        }
                    }
                    break;
                case chromaSubsampling.subsample_422:
                    int_pos = 0;
                    for (int y = 0; y < height_MCUs; y++)
                    {
                        // x steps by 2 over the padded width, so pos + 1 always exists. int_pos
                        // counts chroma blocks independently, one per MCU.
                        for (int x = 0; x < width_MCUs; x += 2)
                        {
                            luminance = true;
                            int pos = x + y * width_MCUs;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[pos]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[pos + 1]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            luminance = false;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cb[int_pos]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cr[int_pos]);
                            overflow = Code(zigzag, file, overflow, luminance, int_pos== q_data_Cb.Count - 1);
                            int_pos += 1;
                        }
                    }
                    break;
                case chromaSubsampling.subsample_420:
                    int_pos = 0;
                    for (int y = 0; y < height_MCUs; y += 2)
                    {
                        for (int x = 0; x < width_MCUs; x += 2)
                        {
                            luminance = true;
                            // second_row + 1 and first_row + 1 stay inside the list because
                            // FillToRightSize made both block counts even.
                            int first_row = x + y * width_MCUs;
                            int second_row = x + (y + 1) * width_MCUs;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[first_row]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[first_row+1]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[second_row]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_y[second_row + 1]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            luminance = false;
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cb[int_pos]);
                            overflow = Code(zigzag, file, overflow, luminance);
                            zigzag = HelpFunctions.GetZigZagFrom_8x8(q_data_Cr[int_pos]);
                            // The final flag compares against the Cb count, so it depends on there
                            // being exactly one chroma block per MCU.
                            overflow = Code(zigzag, file, overflow, luminance, int_pos == q_data_Cb.Count - 1);
                            int_pos += 1;
                        }
                    }
                    break;
                default:
                    Log.Add("SaveFile - JPG - Encoding - Error with subsampling method", Log.MSG_TYPE.error);
                    throw new ArgumentOutOfRangeException();
            }
            Src.Debug.Log.Add("SaveFile - JPG - Encoding - Finished successfully", Src.Debug.Log.MSG_TYPE.message);
        }

        /// <summary>
        /// Entropy-codes one zigzag-ordered block: the DC difference first, then run-length pairs
        /// for the AC terms, mapped to Huffman codes from the luma or chroma tables. The block's
        /// bits are appended to the incoming overflow, written, and the unwritten remainder is
        /// returned.
        /// </summary>
        private BinList Code(List<int> zigzag, BinaryWriter file, BinList overflow, bool luminance, bool last = false)
        {
            List<RLC_AC> rlc_ac_list = new List<RLC_AC>();

            // The overflow bits go first, so the previous block's unfinished byte is completed by
            // this block's DC code.
            BinList bins_to_Write = overflow + CodeDC(Categories.GetCategory(zigzag[0]), zigzag[0], luminance);
            int N = 0;
            for (int i = 1; i < zigzag.Count; i++)
            {
                if (zigzag[i] == 0)
                {
                    N++;
                    // Sixteen zeros in a row become a (15, 0) run entry and the counter restarts,
                    // because a single run can cover at most 15 zeros before a value.
                    if (N > 15)
                    {
                        N = 0;
                        rlc_ac_list.Add(new RLC_AC(15, 0));
                    }
                }
                else
                {
                    // The run counts the zeros since the last nonzero value. The size is the
                    // value's category, which also decides how many value bits are written after
                    // the Huffman code.
                    rlc_ac_list.Add(new RLC_AC(N, Categories.GetCategory(zigzag[i]), zigzag[i]));
                    N = 0;
                }
            }
            //remove exess 0,0
            //the list must end with a 0,0, if the list does not reach the end
            int totallen = 1;
            // totallen counts the coefficient positions covered so far: 1 for DC, plus for each
            // entry its value slot and the zeros before it. A (15, 0) entry covers 16 positions.
            foreach (RLC_AC element in rlc_ac_list)
            {
                totallen += 1 + element.run;
            }
            // Trailing (15, 0) entries describe only zeros that an end marker covers anyway.
            // Example: a single AC value at index 1 followed by 62 zeros leaves three such entries
            // (48 zeros), so totallen goes from 50 down to 2.
            while (rlc_ac_list.Count > 0 && rlc_ac_list[rlc_ac_list.Count - 1].run == 15 && rlc_ac_list[rlc_ac_list.Count - 1].size == 0)
            {
                rlc_ac_list.RemoveAt(rlc_ac_list.Count - 1);
                totallen -= 16;
            }
            // If the block did not reach coefficient 63, an end-of-block (0, 0) entry closes it.
            // With a nonzero last coefficient totallen is 64 and no end marker is added.
            if (totallen < 64)
                rlc_ac_list.Add(new RLC_AC(0, 0));

            //actually write to file
            foreach (RLC_AC element in rlc_ac_list)
            {
                // Entries flagged special get only their Huffman code. Every other entry also gets
                // the value bits for its category.
                if (!element.special)
                {
                    if (luminance)
                        bins_to_Write += DHT.GetBin_Y_AC(element.run, element.size, options.optimal);
                    else
                        bins_to_Write += DHT.GetBin_CbCr_AC(element.run, element.size, options.optimal);
                    bins_to_Write += Categories.GetValue_Bin(Categories.GetCategory(element.value), element.value);
                }
                else
                {
                    if (luminance)
                        bins_to_Write += DHT.GetBin_Y_AC(element.run, element.size, options.optimal);
                    else
                        bins_to_Write += DHT.GetBin_CbCr_AC(element.run, element.size, options.optimal);
                }
            }
            // WriteToFile adds the number of units it writes to datasize through ref and returns
            // the bits it held back, which become the next block's overflow.
            return bins_to_Write.WriteToFile(file, ref datasize, last);
        }

        /// <summary>
        /// The DC code is the Huffman code for the difference's category followed by the value bits
        /// for that category, taken from the luma or chroma DC table.
        /// </summary>
        private BinList CodeDC(int category, int value, bool luminance)
        {
            BinList code;
            if (luminance)
                code = DHT.GetBin_Y_DC(category, options.optimal);
            else
                code = DHT.GetBin_CbCr_DC(category, options.optimal);

            BinList val = Categories.GetValue_Bin(category, value);
            return code + val;
        }

        /// <summary>
        /// Job payload for one background worker. pos is the block index within its component, and
        /// i is the global counter shared by the DCT and quantization passes. Only one of the two
        /// lists carries data; the constructor chosen leaves the other empty.
        /// </summary>
        private class ParallelData
        {
            public List<double> double_data;
            public List<int> int_data;

            public int pos { get; protected set; }
            public int i { get; protected set; }
            public HelpFunctions.YCbCr_type type { get; protected set; }

            /// <summary>
            /// Overload for the DCT pass: carries the spatial sample list.
            /// </summary>
            public ParallelData(int pos, int i, HelpFunctions.YCbCr_type type, List<int> data)
            {
                this.pos = pos;
                this.i = i;
                this.type = type;
                double_data = new List<double>();
                int_data = data;
            }

            /// <summary>
            /// Overload for the quantization pass: carries the coefficient list by reference.
            /// </summary>
            public ParallelData(int pos, int i, HelpFunctions.YCbCr_type type, List<double> dct_data)
            {
                this.pos = pos;
                this.i = i;
                this.type = type;
                double_data = dct_data;
                int_data = new List<int>();
            }
        }
    }
}
