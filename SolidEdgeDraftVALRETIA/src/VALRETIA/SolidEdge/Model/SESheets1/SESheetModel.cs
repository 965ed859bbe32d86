/*
 * Snapshot of a sheet's name, key, size, paper unit and paper size, read once from a COM Sheet or
 * copied from another model, so later comparisons make no COM calls. Equals compares names unless
 * told to ignore them, and sizes unless told to ignore them, with width and height checked within
 * a tolerance that depends on the paper unit.
 */
namespace VALRETIA.SolidEdge.Model.SESheets1
{
    using System.Collections.Generic;

    using VALRETIA.Framework.Math;
    using SolidEdgeDraft_VALRETIA;

    public class SESheetModel
    {
        public enum ECompareMode
        {
            FullCompare,
            IgnoreSheetName,
            IgnoreSize
        }

        public SESheetModel()
        {
            // Defaults keep Name and Key non-null when a model is built empty or from a null
            // sheet.
            BlockNames = new List<string>();
            Name = "";
            Key = "";
        }

        public SESheetModel(Sheet sheet)
            : this()
        {
            if (sheet == null)
            {
                return;
            }
            SheetSetup setup = sheet.SheetSetup;

            Name = sheet.Name;
            Key = sheet.Key;
            Width = setup.SheetWidth;
            Height = setup.SheetHeight;
            _PaperUnit = setup.PaperUnits;
            SetTolerance(_PaperUnit);
            PaperSize = setup.SheetSizeOption;
        }

        /// <summary>
        /// Copies everything but Key and BlockNames, so a copy always has an empty Key.
        /// </summary>
        public SESheetModel(SESheetModel originalSheet)
            : this()
        {
            if (originalSheet == null)
            {
                return;
            }
            Name = originalSheet.Name;
            Width = originalSheet.Width;
            Height = originalSheet.Height;
            _PaperUnit = originalSheet.PaperUnit;
            SetTolerance(_PaperUnit);
            PaperSize = originalSheet.PaperSize;
        }

        /// <summary>
        /// An unlisted unit value leaves the tolerance as it was, zero for a new model.
        /// </summary>
        private void SetTolerance(PaperUnitConstants paperUnit)
        {
            if (paperUnit == PaperUnitConstants.igUnitMillimeters)
            {
                _CompTolerance = 0.0005;
            }
            else if (paperUnit == PaperUnitConstants.igUnitCentimeters)
            {
                _CompTolerance = 0.005;
            }
            else if (paperUnit == PaperUnitConstants.igUnitInches)
            {
                _CompTolerance = 0.00127;
            }
        }

        public string Name { get; private set; }

        public string Key { get; private set; }

        public double Width { get; private set; }

        public double Height { get; private set; }

        public PaperSizeConstants PaperSize { get; private set; }

        public PaperUnitConstants PaperUnit { get { return _PaperUnit; } }

        public List<string> BlockNames { get; private set; }

        public bool Equals(SESheetModel sheet)
        {
            return CompareNameAndSize(sheet, ECompareMode.FullCompare);
        }

        public bool Equals(SESheetModel sheet, ECompareMode compareMode)
        {
            return CompareNameAndSize(sheet, compareMode);
        }

        #region Private methods
        /// <summary>
        /// Only this model's PaperSize picks the branch: if it is custom, units plus width and
        /// height within _CompTolerance are compared, otherwise units plus the size constant, so a
        /// custom and a standard model can compare differently depending on which one Equals is
        /// called on. Example: both igIsoA3Wide, this in millimetres and the other in inches, names
        /// equal: FullCompare fails at the unit check, IgnoreSize returns true.
        /// </summary>
        private bool CompareNameAndSize(SESheetModel sheet, ECompareMode compareMode)
        {
            if (sheet == null)
            {
                return false;
            }

            // IgnoreSheetName skips only this check; units and size are still compared.
            if (compareMode != ECompareMode.IgnoreSheetName && Name != sheet.Name)
            {
                return false;
            }

            if (PaperSize == PaperSizeConstants.igCustomSheetSize)
            {
                if (compareMode == ECompareMode.IgnoreSize)
                {
                    return true;
                }
                else
                {
                    if (_PaperUnit != sheet.PaperUnit)
                    {
                        return false;
                    }

                    if (!Width.EqualWithTolerance(sheet.Width, _CompTolerance) ||
                        !Height.EqualWithTolerance(sheet.Height, _CompTolerance))
                    {
                        return false;
                    }
                }
            }
            else
            {
                if (compareMode == ECompareMode.IgnoreSize)
                {
                    return true;
                }

                if (_PaperUnit != sheet.PaperUnit)
                {
                    return false;
                }

                if (PaperSize != sheet.PaperSize)
                {
                    return false;
                }
            }
            return true;
        }
        #endregion

        #region Private fields
        private PaperUnitConstants _PaperUnit;
        private double _CompTolerance;
        #endregion
    }
}
