using System.Windows.Forms;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

using VALRETIA;
using VALRETIA.SETool;
using VALRETIA.SETool.Common;
using VALRETIA.SETool.Wrapper;
using VALRETIA.SETool.CamModeler;
using VALRETIA.SETool.CamModeler.Converter;

namespace VALRETIA.SETool.CamModeler.CAM
{
    #region ITolerance interface

    /// <summary>
    /// Tolerance interface
    /// </summary>
    internal interface ITolerance
    {
        /// <summary>
        /// DimName
        /// </summary>
        string Name { get; }

        /// <summary>
        /// System name
        /// </summary>
        string SystemName { get; }

        /// <summary>
        /// Basic element name
        /// </summary>
        string ElementName { get; }

        /// <summary>
        /// Basic element system name
        /// </summary>
        string ElementSystemName { get; }

        /// <summary>
        /// Value
        /// </summary>
        double Value { get; }

        /// <summary>
        /// Value in mks
        /// </summary>
        double MKSValue { get; }

        /// <summary>
        /// Is angular tolerance
        /// </summary>
        bool IsAngular { get; }

        /// <summary>
        /// UnitType
        /// </summary>
        int UnitType { get; }

        /// <summary>
        /// Dimension unit, which is used as a base for calculating and converting values
        /// </summary>
        int DimUnit { get; }

        /// <summary>
        /// Conversion class
        /// </summary>
        IUnitValueConverter UnitConverter { get; }

        /// <summary>
        /// Cam action assigned to this tolerance
        /// </summary>
        ICamAction CamAction { get; }

        /// <summary>
        /// Has tolerance
        /// </summary>
        bool HasTolerance { get; }

        /// <summary>
        /// Has class
        /// </summary>
        bool HasClass { get; }

        /// <summary>
        /// Dimension status
        /// </summary>
        DimStatusConstants DimStatus { get; }

        /// <summary>
        /// Is pmi type pmi dim
        /// </summary>
        bool IsPMI { get; }

        /// <summary>
        /// Is tolerance driving
        /// </summary>
        bool IsDriving { get; }

        /// <summary>
        /// Tolerance class number
        /// </summary>
        string ToleranceClass { get; }

        /// <summary>
        /// Tolerance upper
        /// </summary>
        double ToleranceUpper { get; }

        /// <summary>
        /// Tolerance lower
        /// </summary>
        double ToleranceLower { get; }

        /// <summary>
        /// Tolerance element type
        /// </summary>
        CamWorker.EToleranceType ElementType { get; }

        /// <summary>
        /// Defined formula
        /// </summary>
        string Formula { get; }

        /// <summary>
        /// Error message
        /// </summary>
        string ErrorMessage { get; set; }

        /// <summary>
        /// Has error
        /// </summary>
        bool HasError { get; }

        /// <summary>
        /// Update value
        /// </summary>
        /// <param name="value">New value mks</param>
        void UpdateValue(double value);

    }
    #endregion

}
