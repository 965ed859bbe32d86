namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// ToolOptionValues. Contains all enum values the tool uses. Combo box choices are based on these values
    /// </summary>
    public static class ToolOptionValues
    {
        #region Console settings
        /// <summary>
        /// Member names are written like file extensions, so they should stay as they are.
        /// </summary>
        public enum EFileType
        {
            par,
            x_t,
            jt,
            xgl,
            sat,
            model,
            catpart,
            igs,
            stp,
            stl,
            plmxml
        }

        public enum EFileSuffix
        {
            /// <summary>
            /// Decides how a suffix is added to exported file names.
            /// </summary>
            Auto,
            UserDefined,
            NoSuffix
        }
        #endregion

        #region Settings values

        /// <summary>
        /// Defines how dimensions are selected for calculations
        /// </summary>
        public enum EDimSelectOption
        {
            /// <summary>
            /// Explicit values keep stored settings and combo box indexes matched; add new options
            /// at the end.
            /// </summary>
            UserDefined             = 0,
            SelectDimsWithClass     = 1,
            SelectDimsWithTolerance = 2,
            SelectDimsWithClassAndTol = 3
        }

        /// <summary>
        /// Calculation type for cam value
        /// </summary>
        public enum ETypeOfCalculation
        {
            /// <summary>
            /// noCalc is zero and is the default before a type is found.
            /// </summary>
            noCalc          = 0,
            maxCalc         = 1,
            meanCalc        = 2,
            minCalc         = 3,
            /// <summary>
            /// user sits outside the max, mean and min calculations and is set per action.
            /// </summary>
            user            = 4
        }

        #endregion

    }
}
