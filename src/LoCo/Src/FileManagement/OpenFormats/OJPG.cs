/*
 * Decodes a baseline JFIF JPEG file into a Bitmap stored in imageInformation, or sets
 * imageInformation to null and logs the error when any step throws. OpenFile runs a fixed
 * pipeline. LoadBitStream walks the marker segments, filling the shared DHT and QuantizationTables
 * stores and setting DoneChecklist flags, and GetData then Huffman-decodes the scan into the
 * blocks list in stream order. CutToRightSize splits the blocks by component, turns DC differences
 * into absolute values and marks padding Y blocks, and ReorderYBlocks puts the Y blocks into
 * raster order. Dequantization, InverseDCT, Upsampling and ColorTransform then run in that order,
 * each reading the lists the previous step left in the instance fields.
 */
using LoCo.Src.FileManagement.Help;
using LoCo.Src.FileManagement.Help.JPG;
using LoCo.Src.FileManagement.SaveFormats;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;

namespace LoCo.Src.FileManagement.OpenFormats
{
    /// <summary>
    /// An instance keeps the state of one decode in its fields between pipeline steps, so one
    /// OpenFile call must finish before another starts on the same instance.
    /// </summary>
    class OJPG : IOpen
    {
        #region Variables

        /// <summary>
        /// Reader over the open file; the segment readers and GetData all advance it, so they run
        /// in the file's marker order. OpenFile closes it in its finally block.
        /// </summary>
        BinaryReader file;
        /// <summary>
        /// Set only by SOF0; its subsample value decides the block count in GetData and the layout
        /// handling in CutToRightSize, ReorderYBlocks and Upsampling.
        /// </summary>
        SaveOptions_JPEG options;
        /// <summary>
        /// One entry per image pixel in row-major order, width times height, filled by Upsampling
        /// and read by ColorTransform.
        /// </summary>
        List<YCbCr_pixel> YCbCr_matrix;
        /// <summary>
        /// All decoded blocks in scan order with components interleaved per MCU, each holding 64
        /// quantized coefficients.
        /// </summary>
        List<Block> blocks;
        /// <summary>
        /// Ends the marker loop in LoadBitStream; only GetData sets it, so the loop runs until a
        /// scan has been decoded.
        /// </summary>
        bool doneReading = false;
        /// <summary>
        /// Built from blocks by CutToRightSize; the Block objects are shared with blocks, so a
        /// change made through one list shows in the other.
        /// </summary>
        List<Block> blocks_y;
        List<Block> blocks_Cb;
        List<Block> blocks_Cr;

        /// <summary>
        /// Optional timing sink; when it is null no times are recorded.
        /// </summary>
        Tests test;
        /// <summary>
        /// Flags of the required segments seen so far; GetData refuses to decode until every flag
        /// in DoneChecklist.all is set.
        /// </summary>
        DoneChecklist checklist;

        #endregion

        #region Function

        /// <summary>
        /// Only the checklist and the optional test sink are set here; the other fields are filled
        /// per file by OpenFile.
        /// </summary>
        public OJPG(Tests test = null)
        {
            checklist = DoneChecklist.None;
            this.test = test;
        }

        /// <summary>
        /// Returns the filled ImageInformation, or null if any step throws; exceptions do not leave
        /// this method, they are written to Debug.Log.
        /// </summary>
        public override ImageInformation OpenFile(string path)
        {
            imageInformation = new ImageInformation();
            // The output is 24-bit RGB whatever the file's sample precision.
            imageInformation.general.bitDepth = 24;
            imageInformation.general.path = path;

            FileInfo fi = new FileInfo(path);
            imageInformation.general.size = fi.Length;
            imageInformation.general.name = fi.Name;

            // DHT is a shared table store; clearing it first keeps tables from a previously opened
            // file out of this decode.
            DHT.Clear();

            Stopwatch sw = new Stopwatch();
            sw.Start();

            try
            {
                // Open file
                file = new BinaryReader(File.Open(path, FileMode.Open));

                // Load bit stream
                LoadBitStream(path);
                Debug.Log.Add("OJPG - OpenFile - Data were extracted from file", Debug.Log.MSG_TYPE.message);

                // Remove additional blocks (Y)
                Debug.Log.Add("OJPG - OpenFile - Removing additional blocks (Y)", Debug.Log.MSG_TYPE.message);
                // CutToRightSize needs the full blocks list from the scan and must run before
                // ReorderYBlocks, which drops the Y blocks it marked as padding.
                CutToRightSize();

                // Reorder Y blocks
                Debug.Log.Add("OJPG - OpenFile - Reordering Y blocks", Debug.Log.MSG_TYPE.message);
                ReorderYBlocks();

                // Dequantization
                Debug.Log.Add("OJPG - OpenFile - Dequantization", Debug.Log.MSG_TYPE.message);
                // Dequantization and InverseDCT work block by block; only Upsampling needs the Y
                // blocks in raster order.
                Dequantization();

                // Inverse DCT
                Debug.Log.Add("OJPG - OpenFile - Inverse DCT", Debug.Log.MSG_TYPE.message);
                InverseDCT();

                // Upsampling
                Debug.Log.Add("OJPG - OpenFile - Upsampling", Debug.Log.MSG_TYPE.message);
                Upsampling();

                // Color transorm
                Debug.Log.Add("OJPG - OpenFile - Color Transform", Debug.Log.MSG_TYPE.message);
                ColorTransform();

                if (test != null)
                {
                    // Elapsed covers opening, parsing and the whole decode up to the finished
                    // bitmap.
                    test.time_load = sw.Elapsed;
                }
                Debug.Log.Add("OJPG - OpenFile - Image loaded successfully", Debug.Log.MSG_TYPE.message);
            }
            catch (Exception e)
            {
                Debug.Log.Add("OJPG - OpenFile - Error occured: " + e.ToString(), Debug.Log.MSG_TYPE.error);
                // A null result is how the caller learns that the load failed.
                imageInformation = null;

                if (test != null)
                {
                    // A failed load records this fixed span in place of a measured time.
                    test.time_load = new TimeSpan(23, 59, 59);
                }
            }
            finally
            {
                if (file != null) file.Close();
            }

            return imageInformation;
        }

        /// <summary>
        /// Reads marker segments in file order until GetData reports the scan is done; if the file
        /// ends first, ReadByte throws and the exception reaches OpenFile's handler.
        /// </summary>
        private void LoadBitStream(string path)
        {
            imageInformation.general.size = new FileInfo(path).Length;
            imageInformation.general.name = new FileInfo(path).Name;

            doneReading = false;

            try
            {
                // The first two bytes must be the SOI marker or the file is rejected before any
                // segment is read.
                StartOfImage();

                while (!doneReading)
                {
                    byte b;
                    // Bytes between segments are skipped up to the next 0xFF; the byte after it
                    // names the marker.
                    do
                    {
                        // Sync with markers
                        b = file.ReadByte();
                    } while (b != 0xFF);

                    b = file.ReadByte();

                    switch (b)
                    {
                        // Colors
                        case 0xc0: // Start Of Frame
                            // Only marker C0 (baseline) sets sof0; other frame types such as C1 or
                            // C2 fall to the default and are skipped, so GetData then rejects the
                            // file for a missing sof0.
                            SOF0();
                            break;
                        case 0xc4: // Markers of Huffman Tables
                            DHT_method();
                            break;


                        // Magic Numbers
                        case 0xe0:
                            APP0();
                            break;
                        case 0xdb: // Quantization Tables
                            DQT();
                            break;
                        case 0xda: // Start Of Scan
                            // Everything after the SOS header is handed to GetData, which consumes
                            // the rest of the file and sets doneReading.
                            SOS();
                            GetData();
                            break;
                        // Every other segment (APPn, COM, ...) is skipped whole by its length, so
                        // marker bytes inside it, such as an embedded thumbnail's, are not parsed.
                        // Fill bytes and the markers without a length (TEM, RSTn, SOI, EOI) have
                        // nothing to skip.
                        default:
                            if (b != 0xff && b != 0x01 && (b < 0xd0 || b > 0xd9))
                            {
                                // Segment lengths are big-endian and count their own two bytes,
                                // hence the reversal for BitConverter on a little-endian machine
                                // and the minus 2.
                                byte[] temp = file.ReadBytes(2);
                                Array.Reverse(temp);
                                file.ReadBytes(BitConverter.ToUInt16(temp, 0) - 2);
                            }
                            break;
                    }
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }

        #region SectionReader
        /// <summary>
        /// Huffman-decodes the entropy-coded scan into blocks and stops after as many blocks as the
        /// frame size and subsampling call for; DC values stay as differences until
        /// ModifyDCElements resolves them.
        /// </summary>
        private void GetData()
        {
            // Check if all parts were intialized
            if (!checklist.HasFlag(DoneChecklist.all))
            {
                // checklist only ever holds flags from all, so the XOR leaves just the missing
                // ones, for example "dqt1, sos".
                throw new WrongFormatException("Some of the parts were not initialized: " + (checklist ^ DoneChecklist.all));
            }

            Debug.Log.Add("OJPG - Options: " + options.ToString(), Debug.Log.MSG_TYPE.message);

            // Load whole bit stream into memory
            List<byte> data_temp = new List<byte>();
            // The rest of the file is buffered whole, so nothing but the end marker may follow the
            // scan data.
            while (file.BaseStream.Position < file.BaseStream.Length)
            {
                data_temp.Add(file.ReadByte());
            }

            // Check if MCU are ending with 0xFFD9
            if ((data_temp[data_temp.Count - 1] != 0xd9) || ((data_temp[data_temp.Count - 2] != 0xff)))
            {
                // Reached when the file does not end in FF D9, including when other bytes follow
                // it.
                throw new WrongFormatException("Missing EndOfImage (0xFFD9) mark at the end of image");
            }
            // The two end-marker bytes are removed so that AddBinary never turns them into scan
            // bits.
            data_temp.RemoveAt(data_temp.Count - 1);
            data_temp.RemoveAt(data_temp.Count - 1);

            bool stop = false;
            bool block_complete = false;
            int block_position = 0;

            int samples;
            int block_count;
            // Grid size in 8x8 blocks, rounded up; for example width 20 gives 3 columns.
            int width_ranged = (int)Math.Ceiling(imageInformation.general.width / 8.0);
            int height_ranged = (int)Math.Ceiling(imageInformation.general.height / 8.0);
            int width_addit = 0;
            int height_addit = 0;
            switch (options.subsample)
            {
                case SJPG.chromaSubsampling.subsample_444:
                    samples = 1;
                    // 4:4:4 has one Y, one Cb and one Cr block per 8x8 area.
                    block_count = width_ranged * height_ranged * 3;
                    break;
                // 4:2:2 MCUs hold two Y blocks side by side plus one Cb and one Cr, so the Y
                // columns are padded to an even count. For 20x16 pixels, 3 columns become 4,
                // giving 8 Y, 4 Cb and 4 Cr blocks, 16 in all.
                case SJPG.chromaSubsampling.subsample_422:
                    samples = 2;
                    if (width_ranged % 2 != 0) width_addit = 1;
                    int temp = (width_ranged + width_addit) * height_ranged;
                    block_count = temp + 2 * temp / 2;
                    break;
                case SJPG.chromaSubsampling.subsample_420:
                    // 4:2:0 MCUs hold a 2x2 group of Y blocks plus one Cb and one Cr, so both grid
                    // sizes are padded to even. For 24x24 pixels, 3x3 becomes 4x4, giving 16 Y, 4
                    // Cb and 4 Cr blocks, 24 in all.
                    samples = 4;
                    if (width_ranged % 2 != 0) width_addit = 1;
                    if (height_ranged % 2 != 0) height_addit = 1;
                    temp = (width_ranged + width_addit) * (height_ranged + height_addit);
                    block_count = temp + 2 * temp / 4;
                    break;
                default:
                    throw new WrongFormatException("Wrong subsample value");

            }

            // Component state: isLuminance with sample counts the Y blocks of the current MCU,
            // then chroma false selects Cb and chroma true selects Cr.
            bool chroma = false;
            int sample = 0;
            bool isLuminance = true;

            // True while the current block's DC code is still pending, so the DC tables are tried;
            // after it, the AC tables are used.
            bool first_of_MCU = true;

            // Scan bits as a string of '0' and '1' characters, refilled a few bytes at a time by
            // AddBinary.
            string bit_buffer = String.Empty;

            // Bits of the Huffman code being matched, grown one bit at a time until a table lookup
            // succeeds.
            string code_bits = String.Empty;
            blocks = new List<Block>();
            // Coefficients of the current block in zigzag order; entries that are never written
            // must read as 0.
            List<int> output_matix = new List<int>(new int[64]); // needs pre-initialization
            int block_num = 0;

            AddBinary(data_temp, ref bit_buffer);
            while (!stop)
            {
                // if block completed
                if (block_complete)
                {
                    // Closing a block: the next code read is the next block's DC code.
                    first_of_MCU = true;

                    Block.Type type;
                    if (isLuminance)
                    {
                        type = Block.Type.Y;
                    }
                    else
                    {
                        if (chroma)
                        {
                            type = Block.Type.Cr;
                        }
                        else
                        {
                            type = Block.Type.Cb;
                        }
                    }

                    // The zigzag list is turned into row-major 8x8 order before it is stored.
                    blocks.Add(new Block(HelpFunctions.Get8x8From_ZigZag(output_matix), type));

                    output_matix = new List<int>(new int[64]); // needs pre-initialization
                    block_complete = false;
                    block_num++;
                    // Any bits left after the last expected block are ignored.
                    if (block_num == block_count)
                    {
                        stop = true;
                        continue;
                    }
                    block_position = 0;

                    // Advance the component: samples Y blocks, then one Cb, then one Cr, then the
                    // next MCU's Y blocks. For 4:2:0 that is Y Y Y Y Cb Cr, repeating.
                    if (isLuminance)
                    {
                        sample++;
                        if (sample >= samples)
                        {
                            sample = 0;
                            isLuminance = false;
                        }
                    }
                    else
                    {
                        if (chroma)
                        {
                            isLuminance = true;
                            chroma = false;
                        }
                        else
                        {
                            chroma = true;
                        }
                    }
                }

                RLC_AC tempACDC = null;
                // prepare next bits in the stream
                if (bit_buffer.Length == 0) AddBinary(data_temp, ref bit_buffer);
                // Both the bit buffer and the byte data are empty, so the scan ended inside a
                // block.
                if (bit_buffer.Length == 0) throw new IndexOutOfRangeException("Wrong MCU - out of characters");

                code_bits += bit_buffer[0];
                bit_buffer = bit_buffer.Remove(0, 1);
                // JPEG Huffman codes are at most 16 bits long, so a longer prefix with no match
                // cannot be decoded with these tables.
                if (code_bits.Length > 16) throw new WrongFormatException("Unable to decode the file");

                // fing proper DC table
                if (first_of_MCU)
                {
                    if (isLuminance)
                    {
                        // A null result means the bits read so far are not a complete code, and
                        // the loop reads another bit.
                        tempACDC = DHT.TryTable(new BinList(code_bits), DHT.dhtType.DC_luminance);
                    }
                    else
                    {
                        tempACDC = DHT.TryTable(new BinList(code_bits), DHT.dhtType.DC_chrominance);
                    }
                }
                else // find proper AC table
                {
                    if (isLuminance)
                    {
                        tempACDC = DHT.TryTable(new BinList(code_bits), DHT.dhtType.AC_luminance);
                    }
                    else
                    {
                        tempACDC = DHT.TryTable(new BinList(code_bits), DHT.dhtType.AC_chrominance);
                    }
                }

                // decode pixel data
                if (tempACDC != null)
                {
                    code_bits = String.Empty;

                    // As an AC symbol 00 ends the block early; as a DC symbol it means a zero
                    // difference, which leaves entry 0 at 0 and only moves past the DC slot.
                    if (tempACDC.ToString() == "00") // EOB sign byte recognized
                    {
                        if (!first_of_MCU)
                        {
                            block_complete = true;
                            continue;
                        }
                    }
                    else
                    {


                        // Symbol F0 is the run of sixteen zeros (ZRL); it carries no value bits,
                        // so only the position advances: fifteen slots here, the sixteenth (a
                        // zero already) by the common step at the end of the symbol.
                        if (tempACDC.ToString() == "F0") // sixteen zeros
                        {

                            for (int i = 0; i < 15; i++)
                            {
                                output_matix[block_position] = 0;
                                block_position++;
                            }
                        }
                        else
                        {

                            // The value bits may reach past the buffered ones; a single refill
                            // adds up to 32 bits.
                            if (tempACDC.size >= bit_buffer.Length)
                            {
                                AddBinary(data_temp, ref bit_buffer);
                                if (bit_buffer.Length == 0) throw new IndexOutOfRangeException("Wrong MCU - out of characters");
                            }

                            // The next size bits are the coefficient's value, read through
                            // Categories.GetValue.
                            int value = Categories.GetValue(new BinList(bit_buffer.Substring(0, tempACDC.size)));

                            bit_buffer = bit_buffer.Remove(0, tempACDC.size);


                            // run zeros come before the value; with run 3, three zeros are written
                            // and the value lands at the fourth position.
                            if (tempACDC.run != 0)
                            {
                                for (int i = 0; i < tempACDC.run; i++)
                                {
                                    output_matix[block_position] = 0;
                                    block_position++;
                                }
                            }
                            output_matix[block_position] = value;
                        }
                    }
                    code_bits = String.Empty;

                    if (first_of_MCU)
                    {
                        first_of_MCU = !first_of_MCU;
                    }

                    // Position 63 is the last coefficient, so a block that fills all 64 ends
                    // without an end-of-block code.
                    if (block_position == 63)
                    {
                        block_complete = true;
                    }
                    else
                    {
                        if (!(block_position < 64)) throw new IndexOutOfRangeException("Wrong MCU - position > 64");

                        block_position++;
                    }
                }
            }

            // Signals LoadBitStream to stop reading segments.
            doneReading = true;
        }

        /// <summary>
        /// Add x(loadsize) bytes to the bit stream
        /// </summary>
        /// <param name="data">Bit stream</param>
        /// <param name="binary">Result bit stream</param>
        /// <param name="loadsize">Amount of bytes load to the stream</param>
        private void AddBinary(List<byte> data, ref string binary, int loadsize = 4)
        {
            // Check for FF-00 --> FF
            for (int i = 0; i < loadsize; i++)
            {
                // Bytes are taken from the front of data, so data shrinks as bits are produced;
                // once it is empty the buffer stops growing.
                if (data.Count > 0)
                {
                    if (data[0] == 0xff)
                    {
                        // The byte after 0xFF is dropped, undoing the encoder's byte stuffing: FF
                        // 00 in the file adds only the bits of FF.
                        data.RemoveAt(1);
                    }

                    // convert to binary
                    binary += Convert.ToString(data[0], 2).PadLeft(8, '0');
                    data.RemoveAt(0);
                }
                else
                {
                    // end of bytes avaible
                    return;
                }
            }
        }

        /// <summary>
        /// Only the length is used: the header's component selectors and table choices are
        /// discarded, so decoding assumes the order Y, Cb, Cr, with table 0 for luma and the other
        /// tables for chroma.
        /// </summary>
        private void SOS()
        {

            byte[] temp = file.ReadBytes(2);
            Array.Reverse(temp);

            int loaded = BitConverter.ToUInt16(temp, 0) - 2;

            temp = file.ReadBytes(loaded);

            checklist |= DoneChecklist.sos;
        }

        /// <summary>
        /// Reads every Huffman table in the segment and hands each to DHT, choosing the slot from
        /// the class and ID digits.
        /// </summary>
        private void DHT_method()
        {
            byte[] temp = file.ReadBytes(2);
            Array.Reverse(temp);

            int loaded = BitConverter.ToUInt16(temp, 0) - 2;

            temp = file.ReadBytes(loaded);


            // A segment may hold several tables; after each one counter is at the start of the
            // next.
            int counter = 0;
            while (counter < loaded)
            {
                // Table class and ID
                string binary_value = ConvertBytesToString(this.GetSubArray(temp, counter, 1));
                // binary_value holds the byte as two hex digits: the first is the table class (0
                // is DC, anything else AC), the second is the ID (0 is luma, anything else
                // chroma).
                bool isDC = (binary_value[0] == '0');
                bool isLuminance = binary_value[1] == '0';

                // Htable
                List<List<byte>> HuffmanValue = new List<List<byte>>();
                List<int> size = new List<int>();

                // code lengths for each bit
                byte[] Li = this.GetSubArray(temp, counter + 1, 16);

                // Li[i] is the number of codes that are i+1 bits long.
                for (int i = 0; i < 16; i++)
                {
                    HuffmanValue.Add(new List<byte>());
                    size.Add(Li[i]);
                }

                // symbols and their code lengths
                counter += 17;
                // Symbols follow in code-length order, and HuffmanValue[i] collects those of
                // length i+1; counts 0, 2, 3 put the first two symbols in list 1 and the next
                // three in list 2. The loop leaves counter at the start of the next table.
                int huffVal = 0;
                while (huffVal < 16)
                {
                    if (size[huffVal] > 0)
                    {
                        HuffmanValue[huffVal].Add(temp[counter]);
                        size[huffVal]--;
                        counter++;
                    }
                    else
                    {
                        huffVal++;
                    }
                }
                if (isDC && isLuminance)
                {
                    DHT.AssignTables(HuffmanValue, DHT.dhtType.DC_luminance);
                    checklist |= DoneChecklist.dht0;
                }
                else if (!isDC && isLuminance)
                {
                    DHT.AssignTables(HuffmanValue, DHT.dhtType.AC_luminance);
                    checklist |= DoneChecklist.dht1;
                }
                else if (isDC && !isLuminance)
                {
                    DHT.AssignTables(HuffmanValue, DHT.dhtType.DC_chrominance);
                    checklist |= DoneChecklist.dht2;
                }
                else
                {
                    DHT.AssignTables(HuffmanValue, DHT.dhtType.AC_chrominance);
                    checklist |= DoneChecklist.dht3;
                }
            }
        }

        /// <summary>
        /// Reads the image size and the first component's sampling factors; the precision byte, the
        /// component count and the other components are not checked.
        /// </summary>
        private void SOF0()
        {
            // header size
            byte[] temp = file.ReadBytes(2);
            Array.Reverse(temp);

            int loaded = BitConverter.ToUInt16(temp, 0) - 2;

            // Payload layout: byte 0 precision, bytes 1-2 height and 3-4 width (big-endian), byte
            // 5 component count, then three bytes per component starting with its ID and its
            // sampling byte.
            temp = file.ReadBytes(loaded);

            // height
            byte[] height = this.GetSubArray(temp, 1, 2);
            Array.Reverse(height);
            imageInformation.general.height = BitConverter.ToUInt16(height, 0);

            // width
            byte[] width = this.GetSubArray(temp, 3, 2);
            Array.Reverse(width);
            imageInformation.general.width = BitConverter.ToUInt16(width, 0);

            // subsample type
            string binary_value = ConvertBytesToString(this.GetSubArray(temp, 7, 1));

            // Byte 7 is the first component's sampling byte, horizontal factor in the high hex
            // digit and vertical in the low: 11 is 4:4:4, 21 is 4:2:2, 22 is 4:2:0, and anything
            // else is rejected.
            if (binary_value[0] == '1' && binary_value[1] == '1')
            {
                options = new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_444);
            }
            else if (binary_value[0] == '2' && binary_value[1] == '1')
            {
                options = new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_422);
            }
            else if (binary_value[0] == '2' && binary_value[1] == '2')
            {
                options = new SaveOptions_JPEG(SJPG.chromaSubsampling.subsample_420);
            }
            else
            {
                throw new WrongFormatException("Wrong subsampling format");
            }

            checklist |= DoneChecklist.sof0;
        }

        /// <summary>
        /// Loads every quantization table in the segment into QuantizationTables, ID 0 as the luma
        /// table and any other ID as the chroma table.
        /// </summary>
        private void DQT()
        {
            byte[] temp = file.ReadBytes(2);
            Array.Reverse(temp);

            int loaded = BitConverter.ToUInt16(temp, 0) - 2;


            temp = file.ReadBytes(loaded);

            // A segment may hold several tables, one after the other.
            int start = 0;
            while (start < loaded)
            {
                // info
                string binary_value = ConvertBytesToString(this.GetSubArray(temp, start, 1));
                // High hex digit 0 means 8-bit entries; anything else means 16-bit big-endian
                // entries.
                int element_precission = (binary_value[0] == '0') ? 1 : 2;
                int table_ID = (binary_value[1] == '0') ? 0 : 1;

                // table
                List<int> table = new List<int>();
                // The info byte is followed by the table's 64 entries, of one or two bytes each.
                int end = start + 1 + 64 * element_precission;
                for (int i = start + 1; i < end; i++)
                {
                    if (element_precission == 1)
                    {
                        table.Add(temp[i]);
                    }
                    else
                    {
                        byte[] help = this.GetSubArray(temp, i, 2);
                        Array.Reverse(help);
                        table.Add(BitConverter.ToUInt16(help, 0));
                        // The extra increment skips the second byte of the 16-bit entry.
                        i++;
                    }
                }
                start = end;

                // Entries arrive in zigzag order and are stored as row-major 8x8, matching the
                // blocks built in GetData.
                table = HelpFunctions.Get8x8From_ZigZag(table);

                QuantizationTables.LoadReadTable(table, table_ID == 0);

                if (table_ID == 0)
                {
                    checklist |= DoneChecklist.dqt0;
                }
                else
                {
                    checklist |= DoneChecklist.dqt1;
                }
            }
        }

        /// <summary>
        /// Requires the segment to start with the JFIF identifier and ignores the rest; because
        /// app0 is a required flag, a file without such an APP0 is rejected.
        /// </summary>
        private void APP0()
        {
            byte[] temp = file.ReadBytes(2);
            Array.Reverse(temp);
            int loaded = BitConverter.ToUInt16(temp, 0) - 2;

            temp = file.ReadBytes(loaded);

            // JFIF check have to have
            string value = ConvertBytesToString(this.GetSubArray(temp, 0, 5));
            if (value != "4A46494600") throw new WrongFormatException("JFIF marker in App0 not located");

            checklist |= DoneChecklist.app0;
        }

        private void StartOfImage()
        {
            // Two bytes are compared as hex text, so they must be FF then D8.
            byte[] temp = file.ReadBytes(2);
            string file_start = ConvertBytesToString(temp);

            if (file_start != "FFD8") throw new WrongFormatException("Wrong start of Image - FFD8");
        }
        #endregion

        #region Extra

        /// <summary>
        /// Extract SubArray
        /// </summary>
        /// <typeparam name="T">Type of array</typeparam>
        /// <param name="array">Array to extract its SubArray</param>
        /// <param name="index">Start index</param>
        /// <param name="length">Length of SubArray</param>
        /// <returns>SubArray</returns>
        private T[] GetSubArray<T>(T[] array, int index, int length)
        {
            // Array.Copy throws when index plus length runs past the end, so a short segment
            // surfaces as an exception in OpenFile.
            T[] result = new T[length];
            Array.Copy(array, index, result, 0, length);
            return result;
        }

        /// <summary>
        /// Convert Byte array to string
        /// </summary>
        /// <param name="bytes">Byte array to convert</param>
        /// <returns>Result string</returns>
        private String ConvertBytesToString(byte[] bytes)
        {
            String result = string.Empty;
            // Two uppercase hex digits per byte, so {0xFF, 0xD8} gives "FFD8"; the marker checks
            // compare against uppercase text.
            foreach (byte b in bytes) result += string.Format("{0:X2}", b);
            return result;
        }

        #endregion

        #region Process data

        /// <summary>
        /// Recount DC elements
        /// </summary>
        private void ModifyDCElements()
        {
            // Each DC entry holds the difference from the previous block of the same component in
            // scan order; running sums turn them into absolute values, so 5, -2, 3 becomes 5, 3,
            // 6. The first block keeps its value.
            int last_non_null = 0;
            for (int i = 1; i < blocks_y.Count; i++) // Start from 2nd one
            {
                // CutToRightSize runs this before it marks the padding, so every Y block, padding
                // included, still has its data and its difference counts.
                if (blocks_y[i].data != null)
                {
                    blocks_y[i].data[0] = blocks_y[last_non_null].data[0] + blocks_y[i].data[0];

                    last_non_null = i;
                }
                // The Cb and Cr lists are never longer than the Y list, so the Y loop also covers
                // them, using the same index.
                if (i < blocks_Cb.Count)
                {
                    blocks_Cb[i].data[0] = blocks_Cb[i - 1].data[0] + blocks_Cb[i].data[0];
                    blocks_Cr[i].data[0] = blocks_Cr[i - 1].data[0] + blocks_Cr[i].data[0];
                }
            }
        }

        /// <summary>
        /// Cut to the size of picture
        /// </summary>
        private void CutToRightSize()
        {
            // Create blocks from their types

            blocks_y = new List<Block>();
            blocks_Cb = new List<Block>();
            blocks_Cr = new List<Block>();

            // blocks holds the components interleaved; splitting them keeps each component in scan
            // order.
            foreach (Block item in blocks)
            {
                switch (item.type)
                {
                    case Block.Type.Y:
                        blocks_y.Add(item);
                        break;
                    case Block.Type.Cb:
                        blocks_Cb.Add(item);
                        break;
                    case Block.Type.Cr:
                        blocks_Cr.Add(item);
                        break;
                    default:
                        break;
                }
            }

            // Compute DC elements, while the padding blocks still hold their DC differences
            Debug.Log.Add("OJPG - OpenFile - Computing DC elements", Debug.Log.MSG_TYPE.message);
            ModifyDCElements();

            int width = imageInformation.general.width;
            int height = imageInformation.general.height;

            int width_ranged = (int)Math.Ceiling((double)width / 8);
            int height_ranged = (int)Math.Ceiling((double)height / 8);

            bool hasAdjustedWidth = false;
            bool hasAdjustedHeight = false;
            switch (options.subsample)
            {
                case SJPG.chromaSubsampling.subsample_444:
                    break;
                case SJPG.chromaSubsampling.subsample_422:
                    hasAdjustedWidth = (width_ranged % 2 != 0);

                    // With an odd column count every row of Y blocks ends in one padding block;
                    // with 3 columns the rows are 4 long and the padding sits at 3, 7, 11 and so
                    // on.
                    if (hasAdjustedWidth)
                    {
                        // Remove additional columns
                        for (int h = 1; h <= height_ranged; h++)
                        {
                            int blockStart = (h * (width_ranged + 1)) - 1;
                            // Remove
                            blocks_y[blockStart].data = null;
                        }
                    }
                    break;
                case SJPG.chromaSubsampling.subsample_420:
                    hasAdjustedWidth = (width_ranged % 2 != 0);
                    hasAdjustedHeight = (height_ranged % 2 != 0);

                    // With no padding there is nothing to mark, and ReorderYBlocks still reorders.
                    if (!hasAdjustedWidth && !hasAdjustedHeight) return;

                    // This layout places the shared Block objects in raster order only to find the
                    // padding ones; setting data to null on them also marks them in blocks_y, and
                    // the list itself is then discarded.
                    List<Block> blocks_y_new = new List<Block>();
                    for (int h = 0; h < height_ranged + (hasAdjustedHeight ? 1 : 0); h++)
                    {
                        for (int w = 0; w < width_ranged + (hasAdjustedWidth ? 1 : 0); w++)
                        {
                            blocks_y_new.Add(null);
                        }
                    }

                    int from = 0;
                    // Each MCU supplies its four Y blocks in the order top-left, top-right,
                    // bottom-left, bottom-right.
                    for (int h = 0; h < height_ranged + (hasAdjustedHeight ? 1 : 0); h += 2)
                    {
                        for (int w = 0; w < width_ranged + (hasAdjustedWidth ? 1 : 0); w += 2)
                        {
                            int temp = width_ranged + (hasAdjustedWidth ? 1 : 0);
                            int where = w + (h + 0) * temp;
                            int where2 = w + (h + 1) * temp;

                            blocks_y_new[where] = blocks_y[from];
                            from++;
                            blocks_y_new[where + 1] = blocks_y[from];
                            from++;
                            blocks_y_new[where2] = blocks_y[from];
                            from++;
                            blocks_y_new[where2 + 1] = blocks_y[from];
                            from++;


                        }
                    }

                    // The padding is the last column when the width was padded and the last row
                    // when the height was.
                    for (int h = 0; h < height_ranged + (hasAdjustedHeight ? 1 : 0); h++)
                    {
                        if (hasAdjustedWidth)
                        {
                            int temp = width_ranged + (hasAdjustedWidth ? 1 : 0);
                            int index = (temp - 1) + h * temp;
                            blocks_y_new[index].data = null;
                        }

                        if (hasAdjustedHeight)
                        {
                            int from2 = height_ranged + (hasAdjustedHeight ? 1 : 0);
                            int temp = width_ranged + (hasAdjustedWidth ? 1 : 0);
                            if (h == from2 - 1) // at the end
                            {
                                for (int w = 0; w < temp; w++)
                                {
                                    int index = w + h * temp;
                                    blocks_y_new[index].data = null;
                                }
                            }
                        }

                    }

                    break;
            }
        }

        /// <summary>
        /// Reorder Y blocks in the way they were saved to the bit stream (4:4:4)
        /// </summary>
        private void ReorderYBlocks()
        {
            // Whole picture mode
            switch (options.subsample)
            {
                // With 4:4:4 the blocks are already in raster order.
                case SJPG.chromaSubsampling.subsample_444:
                    return;
                case SJPG.chromaSubsampling.subsample_422:
                    // A 4:2:2 MCU puts its two Y blocks side by side, so scan order is already the
                    // raster order of the padded grid; dropping the marked padding leaves the real
                    // grid.
                    blocks_y.RemoveAll(item => item.data == null);
                    return;
                case SJPG.chromaSubsampling.subsample_420:
                    break;
                default:
                    return;
            }

            int width = imageInformation.general.width;
            int height = imageInformation.general.height;

            int width_ranged = (int)Math.Ceiling((double)width / 8);
            int height_ranged = (int)Math.Ceiling((double)height / 8);

            // Adds 1 to an odd count to reach the even padded grid size, so 3 becomes 4.
            width_ranged += width_ranged % 2; // clean 
            height_ranged += height_ranged % 2; // clean 

            List<Block> blocks_y_new = new List<Block>();
            for (int h = 0; h < height_ranged; h++)
            {
                for (int w = 0; w < width_ranged; w++)
                {
                    blocks_y_new.Add(null);
                }
            }

            int from = 0;
            // Same 2x2 placement per MCU as in CutToRightSize, this time kept as the new blocks_y.
            for (int h = 0; h < height_ranged; h += 2)
            {
                for (int w = 0; w < width_ranged; w += 2)
                {
                    int where = w + (h + 0) * width_ranged;
                    int where2 = w + (h + 1) * width_ranged;

                    blocks_y_new[where] = blocks_y[from];
                    from++;
                    blocks_y_new[where + 1] = blocks_y[from];
                    from++;
                    blocks_y_new[where2] = blocks_y[from];
                    from++;
                    blocks_y_new[where2 + 1] = blocks_y[from];
                    from++;


                }
            }
            blocks_y = blocks_y_new;

            // Dropping the blocks CutToRightSize marked leaves a ceil(width/8) by ceil(height/8)
            // grid, row by row, as Upsampling indexes it.
            blocks_y.RemoveAll(item => item.data == null);
        }

        /// <summary>
        /// Dequantize all elements
        /// </summary>
        private void Dequantization()
        {
            // The flag matches the one DQT passed to LoadReadTable: true for the ID 0 table used
            // for Y, false for the chroma table.
            foreach (var item in blocks_y)
            {
                item.data = QuantizationTables.Dequantization(item.data, true);
            }

            foreach (var item in blocks_Cb)
            {
                item.data = QuantizationTables.Dequantization(item.data, false);
            }

            foreach (var item in blocks_Cr)
            {
                item.data = QuantizationTables.Dequantization(item.data, false);
            }
        }

        /// <summary>
        /// Inverse DCT
        /// </summary>
        private void InverseDCT()
        {
            // Results go to data_double and the integer coefficients are cleared, so later steps
            // read only data_double.
            foreach (var item in blocks_y)
            {
                item.data_double = IDCT_2D(item.data);
                item.data.Clear();
            }

            foreach (var item in blocks_Cb)
            {
                item.data_double = IDCT_2D(item.data);
                item.data.Clear();
            }

            foreach (var item in blocks_Cr)
            {
                item.data_double = IDCT_2D(item.data);
                item.data.Clear();
            }
        }

        /// <summary>
        /// Compute IDCT 2D
        /// </summary>
        /// <param name="data">Data</param>
        /// <returns>Computed data</returns>
        private List<double> IDCT_2D(List<int> data)
        {
            // Direct 8x8 inverse DCT: each output sample sums all 64 coefficients times a(u)a(v)
            // and two cosines, with a(0) = sqrt(1/8) and 1/2 otherwise, 4096 inner steps per
            // block. Coefficients are indexed v + u*8 and outputs y + x*8, with u and x the rows.
            // A block holding only a DC of 80 gives 10 in every sample.
            int MCUSize = 8;
            List<double> result = new List<double>(new double[MCUSize * MCUSize]);

            for (int x = 0; x < MCUSize; x++)
            {
                for (int y = 0; y < MCUSize; y++)
                {
                    int position = y + x * MCUSize;

                    double result2 = 0;

                    for (int u = 0; u < MCUSize; u++)
                    {
                        double result_temp1 = 0;
                        for (int v = 0; v < MCUSize; v++)
                        {
                            double a_v = (v == 0) ? Math.Sqrt((double)1 / MCUSize) : Math.Sqrt((double)2 / MCUSize);
                            double a_u = (u == 0) ? Math.Sqrt((double)1 / MCUSize) : Math.Sqrt((double)2 / MCUSize);

                            double v_cos = Math.Cos(((2 * y + 1) * v * Math.PI) / (2 * MCUSize));
                            double u_cos = Math.Cos(((2 * x + 1) * u * Math.PI) / (2 * MCUSize));

                            int inside_position = v + u * MCUSize;
                            result_temp1 = result_temp1 + (data[inside_position] * v_cos * u_cos * a_v * a_u);
                        }
                        result2 += result_temp1;
                    }

                    result[position] = result2;
                }
            }

            return result;
        }

        /// <summary>
        /// Uspsample YCbCr data
        /// </summary>
        private void Upsampling()
        {
            // Builds the width by height YCbCr pixel list: Y, and for 4:4:4 also Cb and Cr, is
            // copied from the blocks in raster block order; for 4:2:2 and 4:2:0 the chroma is
            // filled afterwards by repeating each chroma sample over its pixels.
            int width = imageInformation.general.width;
            int height = imageInformation.general.height;

            int width_ranged = (int)Math.Ceiling((double)width / 8);
            int height_ranged = (int)Math.Ceiling((double)height / 8);

            // Prepare structure
            YCbCr_matrix = new List<YCbCr_pixel>();
            for (int h = 0; h < height; h++)
            {
                for (int w = 0; w < width; w++)
                {
                    YCbCr_matrix.Add(new YCbCr_pixel());
                }
            }


            // Process pixels
            for (int h_big = 0; h_big < height_ranged; h_big++)
            {
                for (int h_small = 0; h_small < 8; h_small++)
                {
                    for (int w_big = 0; w_big < width_ranged; w_big++)
                    {
                        for (int w_small = 0; w_small < 8; w_small++)
                        {
                            int apply_w = w_big * 8 + w_small;
                            int apply_h = h_big * 8 + h_small;

                            // pos_BMP takes blocks_y to be in raster order with width_ranged
                            // blocks per row, as ReorderYBlocks leaves it.
                            int pos_BMP = w_big + h_big * width_ranged;
                            int pos_MCU = w_small + h_small * 8;
                            // Block pixels beyond the image edge are dropped, cropping the partial
                            // blocks at the right and bottom.
                            if (apply_w < width && apply_h < height)
                            {
                                int position = w_big * 8 + w_small + (h_big * width * 8) + (h_small * width);

                                // The cast truncates toward zero and adding 128 undoes the level
                                // shift, so -0.7 becomes 0 and then 128.
                                YCbCr_matrix[position].Y = HelpFunctions.TruncBoundaries_byte((int)blocks_y[pos_BMP].data_double[pos_MCU] + 128);

                                if (options.subsample == SJPG.chromaSubsampling.subsample_444)
                                {
                                    YCbCr_matrix[position].Cb = HelpFunctions.TruncBoundaries_byte((int)blocks_Cb[pos_BMP].data_double[pos_MCU] + 128);
                                    YCbCr_matrix[position].Cr = HelpFunctions.TruncBoundaries_byte((int)blocks_Cr[pos_BMP].data_double[pos_MCU] + 128);
                                }
                            }
                        }
                    }
                }
            }

            switch (options.subsample)
            {
                case SJPG.chromaSubsampling.subsample_422:
                case SJPG.chromaSubsampling.subsample_420:

                    // Chroma blocks per row: one per two Y columns, rounded up, so 3 Y columns
                    // give 2.
                    int width_CbCr_ranged = (int)Math.Ceiling((double)width_ranged / 2);
                    bool subsample_420 = (options.subsample == SJPG.chromaSubsampling.subsample_420);

                    // Each chroma block covers 16 pixels across and 16 (4:2:0) or 8 (4:2:2) down,
                    // and the loops walk that area once per chroma block.
                    int jump_by = subsample_420 ? 2 : 1;
                    for (int h_big = 0; h_big < height_ranged; h_big += jump_by)
                    {
                        for (int h_small = 0; h_small < jump_by * 8; h_small++)
                        {

                            for (int w_big = 0; w_big < width_ranged; w_big += 2)
                            {
                                for (int w_small = 0; w_small < 16; w_small++)
                                {
                                    int apply_w = w_big * 8 + w_small;
                                    int apply_h = h_big * 8 + h_small;

                                    int chroma_block_x = (int)Math.Floor(w_big / 2.0);
                                    int chroma_block_y = subsample_420 ? (int)Math.Floor(h_big / 2.0) : h_big;

                                    int pos_BMP_X = chroma_block_x + chroma_block_y * width_CbCr_ranged;

                                    // Halving the offset repeats each chroma sample over 2 pixels
                                    // across, and 2 down for 4:2:0. In 4:2:0, pixel (21, 9) has
                                    // w_big 2, w_small 5 and h_small 9, so it reads chroma block
                                    // 1, sample 2 + 4*8 = 34.
                                    int chroma_x = (int)Math.Floor(w_small / 2.0);
                                    int chroma_y = subsample_420 ? (int)Math.Floor(h_small / 2.0) : h_small;

                                    int pos_MCU_X = chroma_x + chroma_y * 8;


                                    if (apply_w < width && apply_h < height)
                                    {
                                        int position = w_big * 8 + w_small + (h_big * width * 8) + (h_small * width);

                                        YCbCr_matrix[position].Cb = HelpFunctions.TruncBoundaries_byte((int)blocks_Cb[pos_BMP_X].data_double[pos_MCU_X] + 128);
                                        YCbCr_matrix[position].Cr = HelpFunctions.TruncBoundaries_byte((int)blocks_Cr[pos_BMP_X].data_double[pos_MCU_X] + 128);
                                    }
                                }
                            }
                        }
                    }
                    break;
                case SJPG.chromaSubsampling.subsample_444:
                default:
                    break;
            }
        }

        /// <summary>
        /// Transfer color from YCbCr to RGB = create a bitmap
        /// </summary>
        private void ColorTransform()
        {
            int width = imageInformation.general.width;
            int height = imageInformation.general.height;

            // Each pixel is converted from YCbCr_matrix, which must hold width*height entries in
            // row-major order, and the bitmap becomes the image data.
            Bitmap result_bm = new Bitmap(width, height);


            for (int h = 0; h < height; h++)
            {
                for (int w = 0; w < width; w++)
                {
                    int position = w + h * width;
                    result_bm.SetPixel(w, h, YCbCr_conversions.YCbCrtoRGB(YCbCr_matrix[position]));
                }
            }

            imageInformation.data = result_bm;
        }

        /// <summary>
        /// One 8x8 block of a single component: data holds its 64 coefficients in row-major order
        /// until InverseDCT moves the samples into data_double, and null data marks a padding Y
        /// block.
        /// </summary>
        private class Block
        {
            public enum Type
            {
                Y, Cb, Cr
            }

            List<int> _data;
            List<double> _data_double;
            Type _type;

            public List<int> data
            {
                get
                {
                    return _data;
                }
                set
                {
                    _data = value;
                }
            }

            public List<double> data_double
            {
                get
                {
                    return _data_double;
                }
                set
                {
                    _data_double = value;
                }
            }

            public Type type
            {
                get
                {
                    return _type;
                }
                set
                {
                    _type = value;
                }
            }

            public Block(List<int> data, Type type)
            {
                this.data = data;
                this.type = type;

                this.data_double = new List<double>();
            }

            /// <summary>
            /// This form leaves type at its default, Y.
            /// </summary>
            public Block()
            {
                this.data = new List<int>();
                this.data_double = new List<double>();
            }
        }

        #endregion

        #region SpecialOccasion

        /// <summary>
        /// Thrown for format violations; like every exception raised while decoding, it is caught
        /// in OpenFile and becomes a logged error and a null result.
        /// </summary>
        private class WrongFormatException : Exception
        {
            public WrongFormatException(String message) : base(message)
            {

            }

            public WrongFormatException()
            {
            }
        }

        #endregion

        /// <summary>
        /// Checklist of loaded values for JPG
        /// </summary>
        [Flags]
        private enum DoneChecklist
        {
            None = 0,
            app0 = 1 << 0,
            dqt0 = 1 << 1,
            dqt1 = 1 << 2,
            sof0 = 1 << 3,
            dht0 = 1 << 4,
            dht1 = 1 << 5,
            dht2 = 1 << 6,
            dht3 = 1 << 7,
            sos = 1 << 8,
            /// <summary>
            /// The nine flags GetData requires: APP0, two quantization tables, a baseline frame,
            /// all four Huffman tables and a scan header, so a file with only one table of either
            /// kind is rejected.
            /// </summary>
            all = app0 | dqt0 | dqt1 | sof0 | dht0 | dht1 | dht2 | dht3 | sos,
        }

        #endregion
    }
}
