/*
 * Holds the settings for drawing contour lines and their labels, built from user-entered text by
 * the two TryCreate factories and written to the application's Properties.Settings store. Each
 * TryCreate returns a filled object only when every text field parses, and null otherwise, so
 * callers must check for null. ContourOptions owns a ContourLabelOptions. Its SaveToSettings
 * writes its own values, has the label options write theirs, then commits the store once.
 */
namespace FenviVex
{
    public class ContourLabelOptions
    {
        public uint IsoNumDigits { get; set; }

        public double Scale { get; set; } = 200;

        /// <summary>
        /// Label distance multiplied by the scale; with the defaults this is 200 * 0.25 = 50.
        /// </summary>
        public double ScaledLabelDist
        {
            get
            {
                return Scale * LabelDist;
            }
        }

        /// <summary>
        /// Label height multiplied by the scale; with the defaults this is 200 * 0.003 = 0.6.
        /// </summary>
        public double ScaledLabelHeight
        {
            get
            {
                return Scale * LabelHeight;
            }
        }

        public double LabelDist { get; set; } = 0.25;

        public double LabelHeight { get; set; } = 0.003;

        public enum LabelPositionEnum
        {
            Over,
            Under
        }

        public LabelPositionEnum LabelPosition { get; set; } = LabelPositionEnum.Under;

        public ContourLabelOptions()
        {
        }

        /// <summary>
        /// Only stages values in Settings.Default without calling Save, so a later Save is needed
        /// to persist them, as ContourOptions.SaveToSettings does. The position is stored as a
        /// bool, where true means Over.
        /// </summary>
        public void SaveToSettings()
        {
            Properties.Settings.Default.IsoNumDigits = IsoNumDigits;
            Properties.Settings.Default.Scale = Scale;
            Properties.Settings.Default.LabelHeight = LabelHeight;
            Properties.Settings.Default.LabelDist = LabelDist;
            Properties.Settings.Default.LabelsOver = LabelPosition == LabelPositionEnum.Over;
        }

        public static ContourLabelOptions TryCreate(string txtscale, string labeldist, string labelheight, string isonumberdigits, bool placeOver)
        {
            ContourLabelOptions ret = new ContourLabelOptions();

            uint _digits;
            double _labeldist;
            double _labelheight;
            double _scale;
            // The && chain stops at the first failed parse. The scale text must be longer than two
            // characters and its first two are skipped, so "1:500" parses as 500 while "1:" fails.
            // Parsing follows the current culture's number format.
            if (
                uint.TryParse(isonumberdigits, out _digits) &&
                double.TryParse(labeldist, out _labeldist) &&
                double.TryParse(labelheight, out _labelheight) &&
                txtscale.Length > 2 &&
                double.TryParse(txtscale.Substring(2), out _scale)
                )
            {
                ret.IsoNumDigits = _digits;
                ret.LabelDist = _labeldist;
                ret.LabelHeight = _labelheight;
                ret.Scale = _scale;
                ret.LabelPosition = placeOver ? LabelPositionEnum.Over : LabelPositionEnum.Under;
                return ret;
            }
            return null;
        }
    }

    public class ContourOptions
    {
        public double Isodiastasi { get; set; }

        public double IsoMajor { get; set; }

        public bool Smooth { get; set; }

        public bool LabelContours { get; set; }

        public bool LabelMinorContours { get; set; }

        public ContourLabelOptions ContourLabelOptions { get; set; } = new ContourLabelOptions();

        public ContourOptions()
        {
        }

        public void SaveToSettings()
        {
            Properties.Settings.Default.IsoMajor = IsoMajor;
            Properties.Settings.Default.Isodiastasi = Isodiastasi;
            Properties.Settings.Default.LabelMinor = LabelMinorContours;
            // Label values are staged before the single Save below, so both sets are persisted
            // together.
            ContourLabelOptions.SaveToSettings();
            Properties.Settings.Default.Save();
        }

        public static ContourOptions TryCreate(string isodiastasi, string isomajor, bool smooth, bool labelcontours, bool labelminorcontours, ContourLabelOptions labeloptions = null)
        {
            ContourOptions ret = new ContourOptions();

            double _isodiastasi;
            double _isomajor;
            if (
                double.TryParse(isodiastasi, out _isodiastasi) &&
                double.TryParse(isomajor, out _isomajor))
            {
                ret.Isodiastasi = _isodiastasi;
                ret.IsoMajor = _isomajor;
                ret.Smooth = smooth;
                ret.LabelContours = labelcontours;
                ret.LabelMinorContours = labelminorcontours;
                // A null argument keeps the default label options created along with this object.
                if (labeloptions != null)
                {
                    ret.ContourLabelOptions = labeloptions;
                }
                return ret;
            }
            return null;
        }
    }
}
