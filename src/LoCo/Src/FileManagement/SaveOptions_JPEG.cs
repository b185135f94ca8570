/*
 * Holds the settings for a JPEG save (chroma subsampling, quantization table, optimal and parallel
 * flags) and turns them into text. ToString and GetName give a label such as "JFIF 4:2:0 75%
 * Quality (Optimal)", while GetPath gives a file name such as "JFIF_420_75Q_Opt.jpg". The settings
 * are given to the constructors; the setters are protected.
 */
using static LoCo.Src.FileManagement.SaveFormats.SJPG;
using LoCo.Src.FileManagement.Help.JPG;
namespace LoCo.Src.FileManagement
{
    /// <summary>
    /// JPG ulozeni
    /// </summary>
    internal class SaveOptions_JPEG : SaveOptions
    {
        /// <summary>
        /// Read by ToString and GetPath; a value outside the three handled cases adds no
        /// subsampling part to either string.
        /// </summary>
        public chromaSubsampling subsample { get; protected set; }
        public QuantizationTables.Q_type qtype { get; protected set; }
        public bool parallel { get; protected set; }
        public bool optimal { get; protected set; }


        /// <summary>
        /// Defaults to Q100 with both flags off, so subsample_444 gives "JFIF 4:4:4 100% Quality".
        /// </summary>
        public SaveOptions_JPEG(chromaSubsampling subsample)
        {
            this.subsample = subsample;
            this.qtype = QuantizationTables.Q_type.Q100;
            this.parallel = false;
            this.optimal = false;
        }
        /// <summary>
        /// The flags are optional, so callers may pass only subsample and qtype; note optimal comes
        /// before parallel here and in the strings.
        /// </summary>
        public SaveOptions_JPEG(chromaSubsampling subsample, QuantizationTables.Q_type qtype, bool optimal = false, bool parallel = false)
        {
            this.subsample = subsample;
            this.qtype = qtype;
            this.parallel = parallel;
            this.optimal = optimal;
        }


        public override string ToString()
        {
            // Parts are appended in a fixed order: format, subsampling, quality, then the optional
            // suffixes.
            string str = "JFIF";

            switch (subsample)
            {
                case chromaSubsampling.subsample_444:
                    str += " 4:4:4";
                    break;
                case chromaSubsampling.subsample_422:
                    str += " 4:2:2";
                    break;
                case chromaSubsampling.subsample_420:
                    str += " 4:2:0";
                    break;
            }

            // Each Q_type maps to a percent label and Qstd to Standard Quality; a Q_type member
            // without a case here and in GetPath is left out of both strings.
            switch (qtype)
            {
                case QuantizationTables.Q_type.Qstd:
                    str += " Standard Quality";
                    break;
                case QuantizationTables.Q_type.Q100:
                    str += " 100% Quality";
                    break;
                case QuantizationTables.Q_type.Q95:
                    str += " 95% Quality";
                    break;
                case QuantizationTables.Q_type.Q75:
                    str += " 75% Quality";
                    break;
                case QuantizationTables.Q_type.Q50:
                    str += " 50% Quality";
                    break;
                case QuantizationTables.Q_type.Q25:
                    str += " 25% Quality";
                    break;
                case QuantizationTables.Q_type.Q05:
                    str += " 5% Quality";
                    break;
            }

            // Both flags set gives "... (Optimal) - Parallel".
            str += optimal ? " (Optimal)" : "";
            str += parallel ? " - Parallel" : "";

            return str;
        }

        public string GetName()
        {
            return ToString();
        }

        public string GetPath()
        {
            // Mirrors ToString with underscore tokens, so option sets differing only in an
            // unhandled value map to the same file name.
            string str = "JFIF";

            switch (subsample)
            {
                case chromaSubsampling.subsample_444:
                    str += "_444";
                    break;
                case chromaSubsampling.subsample_422:
                    str += "_422";
                    break;
                case chromaSubsampling.subsample_420:
                    str += "_420";
                    break;
            }

            switch (qtype)
            {
                case QuantizationTables.Q_type.Qstd:
                    str += "_StdQ";
                    break;
                case QuantizationTables.Q_type.Q100:
                    str += "_100Q";
                    break;
                case QuantizationTables.Q_type.Q95:
                    str += "_95Q";
                    break;
                case QuantizationTables.Q_type.Q75:
                    str += "_75Q";
                    break;
                case QuantizationTables.Q_type.Q50:
                    str += "_50Q";
                    break;
                case QuantizationTables.Q_type.Q25:
                    str += "_25Q";
                    break;
                case QuantizationTables.Q_type.Q05:
                    // Q05 is written with a leading zero, as _05Q.
                    str += "_05Q";
                    break;
            }

            str += optimal ? "_Opt" : "";
            str += parallel ? "_Par" : "";
            str += ".jpg";
            return str;
        }
    }
}
