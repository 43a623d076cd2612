/*
 * Holds the tool's user settings as plain get/set properties, each backed by a private field that
 * carries its starting value. Nothing here validates or clamps input, so a value such as a
 * negative width or an out-of-range decimal count is stored as given. Every property is tagged
 * with the CamMod category and a display name equal to its own name, which System.ComponentModel
 * uses to group and label properties in a property grid. Three nested enums give the calculation
 * mode, the export file type and the file-name suffix choice.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;

namespace SyvoVel
{
    internal class Configuration
    {
        #region Enums
        /// <summary>
        /// Numbered explicitly so each name keeps its integer value; calculationValueType starts at
        /// none (0) because the field has no initializer.
        /// </summary>
        public enum TypeOfCalculationValue
        {
            none = 0,
            maximum = 1,
            average = 2,
            minimum = 3
        }
        /// <summary>
        /// fileExtension has no initializer, so it starts at par (0).
        /// </summary>
        public enum FileType
        {
            par = 0,
            x_t = 1,
            jt = 2,
            xgl = 3,
            sat = 4,
            model = 5,
            catpart = 6,
            igs = 7,
            stp = 8,
            stl = 9,
            plmxml = 10
        }
        /// <summary>
        /// Numbering starts with maximum at 0, while TypeOfCalculationValue has maximum at 1, so
        /// casting one enum to the other shifts the meaning by one; convert by name instead.
        /// suffixIndex starts at maximum (0).
        /// </summary>
        public enum FileSuffix
        {
            maximum = 0,
            average = 1,
            minimum = 2,
            mixed = 3,
            custom = 4,
            none = 5
        }
        #endregion

        #region Properties
        [Category("CamMod")]
        [DisplayName("FormFloating")]
        public bool FormFloating
        {
            get { return formFloating; }
            set { formFloating = value; }
        }

        [Category("CamMod")]
        [DisplayName("Top")]
        public int Top
        {
            get { return top; }
            set { top = value; }
        }

        [Category("CamMod")]
        [DisplayName("Left")]
        public int Left
        {
            get { return left; }
            set { left = value; }
        }

        [Category("CamMod")]
        [DisplayName("Width")]
        public int Width
        {
            get { return width; }
            set { width = value; }
        }

        [Category("CamMod")]
        [DisplayName("Height")]
        public int Height
        {
            get { return height; }
            set { height = value; }
        }

        [Category("CamMod")]
        [DisplayName("DimFilter")]
        public int DimFilter
        {
            get { return dimFilter; }
            set { dimFilter = value; }
        }

        [Category("CamMod")]
        [DisplayName("ShowUnits")]
        public bool ShowUnits
        {
            get { return showUnits; }
            set { showUnits = value; }
        }

        [Category("CamMod")]
        [DisplayName("UnitLengthDec")]
        public int UnitLengthDec
        {
            get { return unitLengthDec; }
            set { unitLengthDec = value; }
        }

        [Category("CamMod")]
        [DisplayName("UnitLengthDecTolerance")]
        public int UnitLengthDecTolerance
        {
            get { return unitLengthDecTolerance; }
            set { unitLengthDecTolerance = value; }
        }

        [Category("CamMod")]
        [DisplayName("ProcessSynchrDimensions")]
        public bool ProcessSynchrDimensions
        {
            get { return processSynchrDimensions; }
            set { processSynchrDimensions = value; }
        }

        [Category("CamMod")]
        [DisplayName("ShowAllDimensions")]
        public bool ShowAllDimensions
        {
            get { return showAllDimensions; }
            set { showAllDimensions = value; }
        }

        /// <summary>
        /// The getter returns the stored list itself, so a caller that changes an entry changes the
        /// settings object; the setter replaces the whole list, and null is accepted as is.
        /// </summary>
        [Category("CamMod")]
        [DisplayName("ListColumnWidth")]
        public List<int> ListColumnWidth
        {
            get { return listColumnWidth; }
            set { listColumnWidth = value; }
        }

        [Category("CamMod")]
        [DisplayName("CalculationValueType")]
        public TypeOfCalculationValue CalculationValueType
        {
            get { return calculationValueType; }
            set { calculationValueType = value; }
        }

        [Category("CamMod")]
        [DisplayName("FileExtension")]
        public FileType FileExtension
        {
            get { return fileExtension; }
            set { fileExtension = value; }
        }

        [Category("CamMod")]
        [DisplayName("Location")]
        public string Location
        {
            get { return location; }
            set { location = value; }
        }

        [Category("CamMod")]
        [DisplayName("CheckLocation")]
        public bool CheckLocation
        {
            get { return checkLocation; }
            set { checkLocation = value; }
        }

        [Category("CamMod")]
        [DisplayName("SuffixIndex")]
        public FileSuffix SuffixIndex
        {
            get { return suffixIndex; }
            set { suffixIndex = value; }
        }

        [Category("CamMod")]
        [DisplayName("Text")]
        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        [Category("CamMod")]
        [DisplayName("Comment")]
        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }

        [Category("CamMod")]
        [DisplayName("ResultDecimals")]
        public int ResultDecimals
        {
            get { return resultDecimals; }
            set { resultDecimals = value; }
        }
        #endregion
        #region Variables
        /// <summary>
        /// Starting values that apply when nothing else is assigned: a 650 by 600 size at top/left
        /// 0, two decimals for lengths and tolerances, and four for results.
        /// </summary>
        private bool formFloating = true;
        private int top;
        private int left;
        private int width = 650;
        private int height = 600;
        private int dimFilter;
        private bool showUnits;
        private int unitLengthDec = 2;
        private int unitLengthDecTolerance = 2;
        private bool processSynchrDimensions;
        private bool showAllDimensions = true;
        /// <summary>
        /// Eight column widths in order, one entry per list column.
        /// </summary>
        private List<int> listColumnWidth = new List<int> { 50, 70, 104, 57, 91, 91, 91, 91 };
        private TypeOfCalculationValue calculationValueType;
        private FileType fileExtension;
        /// <summary>
        /// The string settings start as empty strings rather than null, so callers can use them
        /// without a null check.
        /// </summary>
        private string location = String.Empty;
        private bool checkLocation = true;
        private FileSuffix suffixIndex;
        private string text = String.Empty;
        private string comment = String.Empty;
        private int resultDecimals=4;
        #endregion
    }
}
