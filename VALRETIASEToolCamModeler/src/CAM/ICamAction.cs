using System;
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
    #region CamAction interface

    /// <summary>
    /// Cam action interface
    /// </summary>
    internal interface ICamAction
    {
        #region Properties

        #region For column displays

        #region Columns that don't necessarily need sort rule with multiple values defined
        /// <summary>
        /// Key
        /// </summary>
        string Key { get; }

        /// <summary>
        /// Dim Name
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Settable so the order of actions can be changed after they are created.
        /// </summary>
        int OrderNumber { get; set; }
        #endregion

        /// <summary>
        /// Part element name
        /// </summary>
        string ElementName { get; }

        /// <summary>
        /// SE system name for element
        /// </summary>
        string ElementSystemName { get; }

        /// <summary>
        /// Check if it is cam action dim
        /// </summary>
        /// <returns>is dim usable for cam</returns>
        bool IsCamUsable { get; }

        /// <summary>
        /// Get cam generate mode
        /// </summary>
        CamWorker.EModelGenerateMode CamGenerateMode { get; }

        /// <summary>
        /// Calculation type
        /// </summary>
        ToolOptionValues.ETypeOfCalculation CalculationType { get; set; }

        /// <summary>
        /// Is cam attribute set defined
        /// </summary>
        bool HasCamAttribute { get; }

        /// <summary>
        /// Is nominal value defined
        /// </summary>
        bool HasNominalValue { get; }

        /// <summary>
        /// Is ctreation of model enabled for this action
        /// </summary>
        bool Enabled { get; set; }

        /// <summary>
        /// Nominal value
        /// </summary>
        double NominalValue { get; }

        /// <summary>
        /// Decimal places used
        /// </summary>
        int DecimalsRound { get; }

        /// <summary>
        /// Calculated cam value
        /// </summary>
        double CamValue { get; }

        /// <summary>
        /// Calculated rounded cam value
        /// </summary>
        double CamRoundedValue { get; }
        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Update values
        /// </summary>
        /// <param name="modOptions">Model options</param>
        void UpdateValues(ModelOptions modOptions);

        /// <summary>
        /// When Cam is created, this can be used to prepare the element, for example adding fasteners asserts
        /// </summary>
        /// <param name="seDoc">Solid edge document</param>
        /// <returns>Was the operation successfull</returns>
        bool PrepareCamElement(SolidEdgeDocument seDoc);

        /// <summary>
        /// Set custom attribute to track cam relevant dims
        /// </summary>
        /// <param name="seDoc">Solid edge document</param>
        /// <returns>Was the operation successfull</returns>
        bool SetCamInfos(SolidEdgeDocument seDoc);

        /// <summary>
        /// Clear cam infos
        /// </summary>
        /// <param name="seDoc">Solid edge document</param>
        /// <returns>Was the operation successfull</returns>
        bool ClearCamInfos(SolidEdgeDocument seDoc);

        /// <summary>
        /// Change element value
        /// </summary>
        /// <param name="seDoc">Solid edge document</param>
        /// <param name="useCamValue">Use cam value</param>
        /// <param name="removeTolerances">Remove tolerances</param>
        /// <param name="forceDriving">Force driving</param>
        /// <returns>operation success</returns>
        bool ChangeValue(SolidEdgeDocument seDoc, bool useCamValue, bool removeTolerances, bool forceDriving);

        #endregion
    }
    #endregion
}
