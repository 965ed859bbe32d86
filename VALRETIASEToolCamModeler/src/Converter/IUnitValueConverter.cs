using System;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

using VALRETIA.SETool.Wrapper;
using VALRETIA.SETool.Common;

namespace VALRETIA.SETool.CamModeler.Converter
{
    /// <summary>
    /// Interface to handle unit values
    /// </summary>
    internal interface IUnitValueConverter
    {
        #region Properties

        /// <summary>
        /// Unit symbol
        /// </summary>
        string UnitSymbol { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Value to string
        /// </summary>
        /// <param name="value">Value</param>
        /// <param name="decimals">Number of decimals</param>
        /// <param name="showUnit">Should unit symbol be shown</param>
        /// <returns></returns>
        string ValueToString(double value, int decimals, bool showUnit);

        /// <summary>
        /// Convert mks value to value
        /// </summary>
        /// <param name="mksValue">Value</param>
        /// <returns></returns>
        double ValueFromMKSValue(double mksValue);

        /// <summary>
        /// Convert value to mks value
        /// </summary>
        /// <param name="value">Value</param>
        /// <returns></returns>
        double MKSValueFromValue(double value);

        /// <summary>
        /// Round mks value
        /// </summary>
        /// <param name="mksValue">Value</param>
        /// <param name="decimals">Number of decimals</param>
        /// <returns></returns>
        double ToRoundedMKSValue(double mksValue, int decimals);
        #endregion
    }

}
