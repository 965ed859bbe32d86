/*
 * Reads hole tolerances from the first model of a Solid Edge part document and turns each applied
 * one into a tolerance entry keyed by its system name. ReadTolerances walks plain holes and
 * user-defined patterns; each goes through a helper that reads the hole data and calls
 * GetHoleTolerances, which runs seven Add methods in a fixed order, each appending at most one
 * HoleTolerance. Every new entry is added both to the Tolerances property and to the caller's
 * dictionary. CamAction keeps a tolerance's nominal value and, each time CalculationType is set,
 * recomputes a CAM value and its rounded form from the tolerance limits.
 */
using System;
using System.Collections.Generic;

using log4net;

namespace VALRETIA.SETool.CamModeler.CAM
{
    /// <summary>
    /// Reads hole tolerances into the caller's tolerance dictionary. ReadTolerances must run first
    /// on each use, because it is what assigns the logger the private helpers write to.
    /// </summary>
    internal class PartHoleToleranceReader : IToleranceReader
    {
        #region -------Member Vars--------------

        /// <summary>
        /// Assigned in ReadTolerances rather than in the constructor; every private helper logs
        /// through it, and they are only reached from ReadTolerances.
        /// </summary>
        private ILog _logger;

        /// <summary>
        /// EnableHoleTolerances gates the whole read. EnableDiameterHoleClassesOnly drops
        /// hole-class tolerances in every Add method except AddDiameterTolerance, which never
        /// checks it.
        /// </summary>
        private ToolFeatureToggles _FeatureToggles;
        /// <summary>
        /// Supplies the display names in HoleToleranceNames, indexed by the tolerance type cast to
        /// int, and the error format strings.
        /// </summary>
        private ModelOptions _modelOptions;
      

        #endregion


        #region  --------Constructor and Properties--------

        public PartHoleToleranceReader(ModelOptions modelOptions, ToolFeatureToggles featureToggles )
        {
            _FeatureToggles = featureToggles;
            _modelOptions = modelOptions;
           
            // Starts empty and is never cleared, so it gathers the entries from every
            // ReadTolerances call on this instance.
            Tolerances = new Dictionary<string, ITolerance>();

        }

        /// <summary>
        /// Holds only the entries this reader created, unlike the returned dictionary, which also
        /// holds whatever the caller passed in.
        /// </summary>
        public Dictionary<string, ITolerance> Tolerances { get; private set; }

        #endregion


        #region  --------Methods--------

        /// <summary>
        /// Returns the same dictionary object it was given, with the hole entries added to it. If
        /// the toggle is off or the part has no model, it comes back unchanged.
        /// </summary>
        public Dictionary<string, ITolerance> ReadTolerances(Dictionary<string, ITolerance> tolerancesIn, SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDocument, Common.Messages userMessages)
        {
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            Dictionary<string, ITolerance> currentTolerances = tolerancesIn;
            // The cast yields null for any document that is not a part document, and the next line
            // dereferences it, so callers must pass a part document.
            SolidEdgePart_VALRETIA.PartDocument partDoc = ((object)seDocument) as SolidEdgePart_VALRETIA.PartDocument;
            SolidEdgePart_VALRETIA.Models partModels = partDoc.Models;
            SolidEdgePart_VALRETIA.Model partModel = null;

            // Checked only after the models collection has been read, so a non-part document fails
            // before the toggle can return.
            if (!_FeatureToggles.EnableHoleTolerances)
                return currentTolerances;

            if (partModels.Count <= 0)
                return currentTolerances;

            // Only the first model is examined; any further models in the part are ignored.
            partModel = partModels.Item(1);

            if(partModel.Holes != null && partModel.Holes.Count > 0)
            {
                foreach(SolidEdgePart_VALRETIA.Hole hole in partModel.Holes)
                {
                    // GetSimpleHoleInfos returns null when reading the hole throws, and iterating
                    // null here would throw. Like the pattern loop below, such a hole is skipped.
                    List<ITolerance> seHoleTolInfos = GetSimpleHoleInfos(tolerancesIn, hole, _modelOptions, userMessages );

                    if (seHoleTolInfos == null)
                    {
                        continue;
                    }

                    // The cast to HoleTolerance holds because GetHoleTolerances builds only
                    // HoleTolerance objects.
                    foreach(HoleTolerance seHoleTolInfo  in seHoleTolInfos )
                    {
                        string errorMsg = "";
                        ITolerance tolExists = null;
                       
                        // Only diameter and the three depth-like types are checked for duplicates;
                        // counterbore diameter, countersink diameter and thread depth entries
                        // leave tolExists null and never get this message.
                        if (seHoleTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.Diameter)
                        {
                            // tolerancesIn is the same object as currentTolerances, so hole
                            // entries added earlier in this call are also candidates here.
                            tolExists = FindDiameterTolerance(tolerancesIn, seHoleTolInfo);
                        }

                        if (seHoleTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.FiniteDepth ||
                            seHoleTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.CounterBoreDepth ||
                            seHoleTolInfo.HoleToleranceType == HoleTolerance.EHoleToleranceType.Head_Clearance )
                        {
                            tolExists = FindDepthTolerance(tolerancesIn, seHoleTolInfo);
                        }

                             
                        // A match does not stop the entry from being added; it only records which
                        // existing tolerance already covers the element, formatted with element
                        // name, element type and that tolerance's name.
                        if (tolExists != null)
                        {
                            errorMsg = String.Format(_modelOptions.DimToleranceErrorText4, seHoleTolInfo.ElementName, seHoleTolInfo.ElementType, tolExists.Name);
                            seHoleTolInfo.ErrorMessage = errorMsg;
                        }

                        // Dictionary.Add throws ArgumentException on a key already present, so a
                        // SystemName already in either dictionary, including one from an earlier
                        // call on this instance, ends the read with an exception.
                        Tolerances.Add(seHoleTolInfo.SystemName, seHoleTolInfo);
                        currentTolerances.Add(seHoleTolInfo.SystemName, seHoleTolInfo);
                    }
                }
            }

            // Pattern entries are added without the duplicate lookup and error message that plain
            // hole entries get.
            if (partModel.UserDefinedPatterns != null && partModel.UserDefinedPatterns.Count > 0)
            {
                foreach (SolidEdgePart_VALRETIA.UserDefinedPattern holePattern in partModel.UserDefinedPatterns)
                {
                    IEnumerable<ITolerance> seHoleTolPatternInfos = GetHoleUserPatternInfos(tolerancesIn , holePattern, _modelOptions, userMessages );

                    if (seHoleTolPatternInfos == null)
                    {
                        continue;
                    }

                    // A pattern that is suppressed yields an empty list, while a pattern with no
                    // usable first input hole yields null and is skipped above.
                    foreach (ITolerance seHoleTolInfo in seHoleTolPatternInfos)
                    {
                        _logger.DebugFormat("Dim {0}", seHoleTolInfo);
                        Tolerances.Add(seHoleTolInfo.SystemName, seHoleTolInfo);
                        currentTolerances.Add(seHoleTolInfo.SystemName, seHoleTolInfo);
                    }
                }
            }

            return currentTolerances;
        }

        /// <summary>
        /// Returns the first entry for the same element system name whose element type is HoleDim
        /// and whose CAM action is usable, or null if none is. Each candidate must have a non-null
        /// CamAction, because it is read without a check.
        /// </summary>
        private ITolerance FindDiameterTolerance(Dictionary<string, ITolerance> tolerancesIn, ITolerance newTolerance)
        {

            ITolerance tolFound = null;

            // Candidates come only from the entries ToleranceQuery returns for the new tolerance's
            // element system name.
            var diameters = ToleranceQuery.GetByElementName(tolerancesIn, newTolerance.ElementSystemName);

            foreach (ITolerance dim in diameters)
            {
                if (dim.ElementType == CamWorker.EToleranceType.HoleDim && dim.CamAction.IsCamUsable)
                {
                    tolFound = dim;
                    break;
                } 
            }

            return tolFound;
        }

        /// <summary>
        /// Matches an existing entry whose SystemName equals the new one with every colon turned
        /// into an underscore, for example "H1:Depth" matching "H1_Depth", provided its CAM action
        /// is usable; otherwise returns null.
        /// </summary>
        private ITolerance FindDepthTolerance(Dictionary<string, ITolerance> tolerancesIn, ITolerance newTolerance)
        {

            ITolerance tolFound = null;


            var diameters = ToleranceQuery.GetByElementName(tolerancesIn, newTolerance.ElementSystemName);

            foreach (ITolerance dim in diameters)
            {
                // Both the name match and usability are needed; the first entry meeting them wins
                // and the search stops.
                if (dim.SystemName == newTolerance.SystemName.Replace(":", "_") && dim.CamAction.IsCamUsable)
                {
                    tolFound = dim;
                    break;
                }
            }

            return tolFound;

        }

        /// <summary>
        /// Returns an empty list for a suppressed hole, so the caller adds nothing, and null when
        /// reading the hole throws, after logging the hole's display name.
        /// </summary>
        private List<ITolerance> GetSimpleHoleInfos(Dictionary<string, ITolerance> tolerancesIn, SolidEdgePart_VALRETIA.Hole hole, ModelOptions modelOptions, Common.Messages userMessages)
        {
            List<ITolerance> HoleTolInfos = null;

            if (hole.Suppress == true)
            {
                _logger.Info("Ignore suppressed hole " + hole.Name);
                return new List<ITolerance>();
            }

            try
            {
                // A null hole data makes GetHoleTolerances return an empty list rather than fail.
                SolidEdgePart_VALRETIA.HoleData holeData = hole.HoleData as SolidEdgePart_VALRETIA.HoleData;
                double holeDepth = 0;
                // Depth stays 0 for any extent other than finite, and AddDepthTolerance treats 0
                // as no depth tolerance.
                if (hole.ExtentType == SolidEdgePart_VALRETIA.FeaturePropertyConstants.seExtentFinite)
                {
                    holeDepth = hole.Depth;
                }

                // isPattern is false here; the hole's own name and system name label the entries.
                HoleTolInfos = GetHoleTolerances(tolerancesIn, holeDepth, holeData, hole.Name, hole.SystemName, false, modelOptions, userMessages);

                return HoleTolInfos;

            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Hole {0}, Error={1}", hole.DisplayName, ex.Message);
            }

            return HoleTolInfos;
        }

        /// <summary>
        /// Builds entries from the first input feature of a user-defined pattern, labelled with the
        /// pattern's name and system name. Returns an empty list when the pattern is suppressed,
        /// null when it has no input features, when the first one is not a hole, or when reading
        /// throws.
        /// </summary>
        private IEnumerable<ITolerance> GetHoleUserPatternInfos(Dictionary<string, ITolerance> tolerancesIn, SolidEdgePart_VALRETIA.UserDefinedPattern holePattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            List<ITolerance> HoleTolInfos = null;

            if (holePattern.Suppress == true)
            {
                _logger.Info("Ignore suppressed hole pattern " + holePattern.Name);
                return new List<ITolerance>();
            }
            try
            {

                // A zero-length object array is passed by reference so the call can replace it
                // with the pattern's input features.
                Array holeFeatures = Array.CreateInstance(typeof(Object), 0);

                holePattern.GetInputFeatures(ref holeFeatures);

                if (holeFeatures.Length == 0)
                {
                    return HoleTolInfos;
                }

                SolidEdgePart_VALRETIA.Hole hole = null;
                SolidEdgePart_VALRETIA.HoleData holeData = null;
                double holeDepth = 0;

                // Only the first input feature is used; any further holes in the pattern are
                // ignored, so the pattern takes that hole's tolerances.
                hole = holeFeatures.GetValue(0) as SolidEdgePart_VALRETIA.Hole;

                if (hole == null)
                {
                    return HoleTolInfos;
                }


                holeData = hole.HoleData as SolidEdgePart_VALRETIA.HoleData;

                if (hole.ExtentType == SolidEdgePart_VALRETIA.FeaturePropertyConstants.seExtentFinite)
                {
                    holeDepth = hole.Depth;
                }


                // isPattern is true here, and the pattern's names rather than the hole's are used,
                // so the entry keys follow the pattern.
                HoleTolInfos = GetHoleTolerances(tolerancesIn, holeDepth, holeData, holePattern.Name, holePattern.SystemName, true, modelOptions, userMessages);

                return HoleTolInfos;

            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Hole {0}, Error={1}", holePattern.DisplayName, ex.Message);
            }

            return HoleTolInfos;
        }

        /// <summary>
        /// Runs the seven Add methods in this order against one list. An exception in any of them
        /// ends the sequence: entries already added are still returned, the remaining kinds are
        /// skipped, and nothing is logged.
        /// </summary>
        private List<ITolerance> GetHoleTolerances(Dictionary<string, ITolerance> tolerances, double holeDepth, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            List<ITolerance> HoleTolInfos = new List<ITolerance>();

            // A hole without hole data yields an empty list, not null.
            if (seHoleData == null)
            {
                return HoleTolInfos;
            }

            try
            {
                AddDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddDepthTolerance(HoleTolInfos, seHoleData, holeDepth, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterBoreDepthTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterBoreDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddHeadClearanceTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddCounterSinkDiameterTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

                AddThreadDepthTolerance(HoleTolInfos, seHoleData, holeName, holeSystemName, isPattern, modelOptions, userMessages);

            }
            catch (Exception)
            {
            }


            return HoleTolInfos;
        }

        /// <summary>
        /// Adds a hole diameter entry when a hole-class or unilateral diameter tolerance is
        /// applied; any other tolerance type adds nothing. Tapped holes are skipped entirely. This
        /// is the only Add method not gated by EnableDiameterHoleClassesOnly.
        /// </summary>
        private void AddDiameterTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.TreatmentType == SolidEdgePart_VALRETIA.FeaturePropertyConstants.seTapped)
            {
                return;
            }


            // The applied flag is numeric; any value above zero counts as applied.
            if (seHoleData.IsHoleDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.Diameter;
                if (seHoleData.HoleDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {
                    var upperName = seHoleData.HoleDiameterToleranceHoleClassUpper;
                    var lowerName = seHoleData.HoleDiameterToleranceHoleClassLower;

                    // HoleToleranceNames is indexed by the enum value, so its order must match
                    // EHoleToleranceType. The hole-class name and its upper and lower limits are
                    // passed as given.
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.HoleDiameter, seHoleData.HoleDiameterToleranceHoleClassName, seHoleData.HoleDiameterToleranceHoleClassUpper, seHoleData.HoleDiameterToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // A hole-class diameter with no class name is still added, but carries the
                    // DimHoleErrorText2 message naming the hole and the tolerance kind.
                    if (String.IsNullOrEmpty(seHoleData.HoleDiameterToleranceHoleClassName))
                    {
                        HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText2, holeName, modelOptions.HoleToleranceNames[(int)type]);
                        _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                    }

                } else if (seHoleData.HoleDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    // A unilateral tolerance has no class name, so an empty string is passed with
                    // the unit upper and lower limits.
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.HoleDiameter, "", seHoleData.HoleDiameterUnitToleranceUpper, seHoleData.HoleDiameterUnitToleranceLower, modelOptions, userMessages );
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);

            }

        }

        /// <summary>
        /// Adds a finite-depth entry from the depth passed in. A depth of 0, which non-finite holes
        /// and patterns get, adds nothing.
        /// </summary>
        private void AddDepthTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, double depth, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (depth == 0)
            {
                return;
            }


            if (seHoleData.IsHoleDepthToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.FiniteDepth;
                if (seHoleData.HoleDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    // With the toggle on, a hole-class depth is dropped before any entry is built.
                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, depth, seHoleData.HoleDepthToleranceHoleClassName, seHoleData.HoleDepthToleranceHoleClassUpper, seHoleData.HoleDepthToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // Every hole-class depth entry gets the DimHoleErrorText3 message, whatever
                    // its class name; the entry is still added.
                    HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText3, holeName, modelOptions.HoleToleranceNames[(int)type]);
                    _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                }
                else if (seHoleData.HoleDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, depth, "", seHoleData.HoleDepthUnitToleranceUpper, seHoleData.HoleDepthUnitToleranceLower, modelOptions, userMessages );
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);
            }

        }

        /// <summary>
        /// Adds a counterbore depth entry, only for holes whose type is seAcbi, using the hole
        /// data's counterbore depth as the value.
        /// </summary>
        private void AddCounterBoreDepthTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.HoleType != SolidEdgePart_VALRETIA.FeaturePropertyConstants.seAcbi)
            {
                return;
            }

            if (seHoleData.IsCounterBoreDepthToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.CounterBoreDepth;

                if (seHoleData.CounterBoreDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CounterboreDepth, seHoleData.CounterBoreDepthToleranceHoleClassName, seHoleData.CounterBoreDepthToleranceHoleClassUpper, seHoleData.CounterBoreDepthToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // As with hole depth, every hole-class counterbore depth entry carries
                    // DimHoleErrorText3.
                    HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText3, holeName, modelOptions.HoleToleranceNames[(int)type]);
                    _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                }
                else if (seHoleData.CounterBoreDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CounterboreDepth, "", seHoleData.CounterBoreDepthUnitToleranceUpper, seHoleData.CounterBoreDepthUnitToleranceLower, modelOptions, userMessages );
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);

            }

        }

        /// <summary>
        /// Adds a counterbore diameter entry, only for seAcbi holes, using the counterbore diameter
        /// as the value.
        /// </summary>
        private void AddCounterBoreDiameterTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.HoleType != SolidEdgePart_VALRETIA.FeaturePropertyConstants.seAcbi)
            {
                return;
            }

            if (seHoleData.IsCounterBoreDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.CounterBoreDiameter;
                if (seHoleData.CounterBoreDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CounterboreDiameter, seHoleData.CounterBoreDiameterToleranceHoleClassName, seHoleData.CounterBoreDiameterToleranceHoleClassUpper, seHoleData.CounterBoreDiameterToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // Unlike the depth kinds, the error is set only when the class name is
                    // missing, matching the hole diameter rule.
                    if (String.IsNullOrEmpty(seHoleData.CounterBoreDiameterToleranceHoleClassName))
                    {
                        HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText2, holeName, modelOptions.HoleToleranceNames[(int)type]);
                        _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                    }


                }
                else if (seHoleData.CounterBoreDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CounterboreDiameter, "", seHoleData.CounterBoreDiameterUnitToleranceUpper, seHoleData.CounterBoreDiameterUnitToleranceLower, modelOptions, userMessages );
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);

            }

        }

        /// <summary>
        /// Adds a head clearance entry, only for holes whose type is seAhcs, using the head
        /// clearance as the value.
        /// </summary>
        private void AddHeadClearanceTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.HoleType != SolidEdgePart_VALRETIA.FeaturePropertyConstants.seAhcs)
            {
                return;
            }

            if (seHoleData.IsHeadClearanceToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.Head_Clearance;
                if (seHoleData.HeadClearanceToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.HeadClearance, seHoleData.HeadClearanceToleranceHoleClassName, seHoleData.HeadClearanceToleranceHoleClassUpper, seHoleData.HeadClearanceToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // Every hole-class head clearance entry carries DimHoleErrorText3.
                    HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText3, holeName, modelOptions.HoleToleranceNames[(int)type]);
                    _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                }
                else if (seHoleData.HeadClearanceToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.HeadClearance, "", seHoleData.HeadClearanceUnitToleranceUpper, seHoleData.HeadClearanceUnitToleranceLower, modelOptions, userMessages );
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);

            }

        }

        /// <summary>
        /// Uses the same seAhcs hole-type check as head clearance, so only those holes can get a
        /// countersink diameter entry.
        /// </summary>
        private void AddCounterSinkDiameterTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.HoleType != SolidEdgePart_VALRETIA.FeaturePropertyConstants.seAhcs)
            {
                return;
            }

            if (seHoleData.IsCounterSinkDiameterToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.CounterSinkDiameter;
                if (seHoleData.CounterSinkDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CountersinkDiameter, seHoleData.CounterSinkDiameterToleranceHoleClassName, seHoleData.CounterSinkDiameterToleranceHoleClassUpper, seHoleData.CounterSinkDiameterToleranceHoleClassLower, modelOptions, userMessages); 
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // The error text is set only when the class name is empty, as for the other
                    // diameter kinds.
                    if (String.IsNullOrEmpty(seHoleData.CounterSinkDiameterToleranceHoleClassName))
                    {
                        HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText2, holeName, modelOptions.HoleToleranceNames[(int)type]);
                        _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                    }

                }
                else if (seHoleData.CounterSinkDiameterToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.CountersinkDiameter, "", seHoleData.CounterSinkDiameterUnitToleranceUpper, seHoleData.CounterSinkDiameterUnitToleranceLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);
            }
        }

        /// <summary>
        /// Adds a thread depth entry with the type TreadDepth, using the hole data's thread depth
        /// as the value. It checks neither hole type nor treatment type, only the applied flag.
        /// </summary>
        private void AddThreadDepthTolerance(List<ITolerance> HoleTolInfos, SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, bool isPattern, ModelOptions modelOptions, Common.Messages userMessages)
        {
            HoleTolerance HoleTolInfo = null;

            if (seHoleData.IsThreadTaperDepthToleranceApplied > 0)
            {
                HoleTolerance.EHoleToleranceType type = HoleTolerance.EHoleToleranceType.TreadDepth;
                if (seHoleData.ThreadTaperDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceHoleClass)
                {

                    if (_FeatureToggles.EnableDiameterHoleClassesOnly)
                    {
                        return;
                    }

                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.ThreadDepth, seHoleData.ThreadTaperDepthToleranceHoleClassName, seHoleData.ThreadTaperDepthToleranceHoleClassUpper, seHoleData.ThreadTaperDepthToleranceHoleClassLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);

                    // Every hole-class thread depth entry carries DimHoleErrorText3.
                    HoleTolInfo.ErrorMessage = String.Format( modelOptions.DimHoleErrorText3, holeName, modelOptions.HoleToleranceNames[(int)type]);
                    _logger.ErrorFormat("Dim {0}", HoleTolInfo);
                }
                else if (seHoleData.ThreadTaperDepthToleranceType == SolidEdgePart_VALRETIA.HoleToleranceTypeConstants.seHoleToleranceUnilateralTolerance)
                {
                    HoleTolInfo = new HoleTolerance(seHoleData, holeName, holeSystemName, type, modelOptions.HoleToleranceNames[(int)type], isPattern, seHoleData.ThreadDepth, "", seHoleData.ThreadTaperDepthUnitToleranceUpper, seHoleData.ThreadTaperDepthUnitToleranceLower, modelOptions, userMessages);
                    _logger.DebugFormat("Dim {0}", HoleTolInfo);
                }
                else
                {
                    //User tolerance
                    return;
                }

                HoleTolInfos.Add(HoleTolInfo);

            }

        }


        #endregion
    }

    /// <summary>
    /// Holds one tolerance's identifiers and its CAM value. The value is recomputed from the parent
    /// tolerance each time CalculationType is assigned.
    /// </summary>
    internal class CamAction : ICamAction
        {
        #region  --------Member Vars--------

        private ILog _logger;
        /// <summary>
        /// Kept so the CAM value can be recalculated from the tolerance's current values on each
        /// CalculationType change.
        /// </summary>
        protected ITolerance ParentTolerance;
        protected ModelOptions ModelOptions;
        protected Common.Messages UserMessages;

        protected int _orderNumber;
        protected ToolOptionValues.ETypeOfCalculation _calculationType;
        protected Boolean _hasNominalValue;
        protected Boolean _enabled;

        protected double _nominalValue;
        protected int _decimalsRound;

        #endregion

        #region  --------Constructor--------

        /// <summary>
        /// Copies the tolerance's keys and names, then assigns noCalc last so the CAM values are
        /// computed right away. That assignment needs ParentTolerance and ModelOptions already set.
        /// </summary>
        public CamAction(ITolerance tolerance, ModelOptions modelOptions, Common.Messages userMessages)
        {
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            this.ParentTolerance = tolerance;
            this.ModelOptions = modelOptions;
            this.UserMessages = userMessages;

            this.Key = tolerance.SystemName;
            this.Name = tolerance.Name;
            this.ElementName = tolerance.ElementName;
            this.ElementSystemName = tolerance.ElementSystemName;
            // Set from the tolerance's document-unit value, but the noCalc assignment below
            // replaces it with MKSValue, because HasNominalValue is true.
            this._nominalValue = tolerance.Value;
            // This class sets the flag only to true, so UpdateCamAction takes the branch that
            // recomputes the nominal value.
            _hasNominalValue = true;
            this.CamGenerateMode = modelOptions.GenerateMode;
            this.CalculationType = ToolOptionValues.ETypeOfCalculation.noCalc;
        }

        #endregion


        #region  --------Properties--------

        public string Key { get; protected set; }
        public string Name { get; protected set; }
        public string ElementName { get; protected set; }
        public string ElementSystemName { get; protected set; }
        public int OrderNumber { get { return _orderNumber; } set { _orderNumber = value; } }
        /// <summary>
        /// Nothing in this class sets it, so it stays false unless a derived class does. While
        /// false, Enabled ignores assignments and the find methods above never match this action.
        /// </summary>
        public bool IsCamUsable { get; protected set; }

        public CamWorker.EModelGenerateMode CamGenerateMode { get; protected set; }

        /// <summary>
        /// The setter does not store the value itself; CalculateCamValues stores it while
        /// recomputing, so every assignment, even of the current value, recalculates.
        /// </summary>
        public virtual ToolOptionValues.ETypeOfCalculation CalculationType
        {
            get
            {
                return _calculationType;
            }
            set
            {
                UpdateCamAction(value, this.ModelOptions);
            }
        }

        


        public bool HasCamAttribute { get; protected set; }
        public bool HasNominalValue { get { return _hasNominalValue; } }
        /// <summary>
        /// Assignments are silently ignored while IsCamUsable is false.
        /// </summary>
        public bool Enabled { get { return _enabled; } set { if (IsCamUsable) { _enabled = value; } } }

        public double NominalValue { get { return _nominalValue; } }

        public double CamValue { get; protected set; }
        public double CamRoundedValue { get; protected set; }

        public int DecimalsRound { get { return _decimalsRound; } }

       

        #endregion

        #region  --------Private and Protecetd Methods--------

        /// <summary>
        /// Picks angular or linear rounding decimals from the options according to the parent
        /// tolerance. HasNominalValue true leads to a fresh calculation, false to a plain copy of
        /// the MKS value.
        /// </summary>
        protected virtual void UpdateCamAction(ToolOptionValues.ETypeOfCalculation CalcType, ModelOptions MOptions)
        {

            if (HasNominalValue)
            {
                //Linear or angular?
                if (this.ParentTolerance.IsAngular)
                {
                    CalculateCamValues(this.ParentTolerance, CalcType, MOptions.RoundAngToDecimals, false);
                }
                else
                {
                    CalculateCamValues(this.ParentTolerance, CalcType, MOptions.RoundLinToDecimals, false);
                }

            } else
            {
                //Linear or angular?
                if (this.ParentTolerance.IsAngular)
                {
                    CalculateCamValues(this.ParentTolerance, CalcType, MOptions.RoundAngToDecimals, true);
                }
                else
                {
                    CalculateCamValues(this.ParentTolerance, CalcType, MOptions.RoundLinToDecimals, true);
                }
            }
                




        }

        /// <summary>
        /// Stores the calculation type and decimals, then fills CamValue and CamRoundedValue. With
        /// useSavedNominal, CamValue is the MKS value whatever option was chosen and the nominal is
        /// left alone; otherwise the nominal becomes the MKS value and CamValue follows the option.
        /// </summary>
        private void CalculateCamValues(ITolerance dimInfo, ToolOptionValues.ETypeOfCalculation calculationOption, int valueDecimals, Boolean useSavedNominal)
        {
            _calculationType = calculationOption;

            // Resetting first leaves CamValue at 0 if an option outside the four handled cases
            // reaches CalcValue.
            this.CamValue = 0;
            this._decimalsRound = valueDecimals;

            if (useSavedNominal)
            {
                CamValue = dimInfo.MKSValue;

                this.CamRoundedValue = dimInfo.UnitConverter.ToRoundedMKSValue(CamValue, DecimalsRound);

            } else
            {
                this._nominalValue = dimInfo.MKSValue;

                this.CamValue = CalcValue(dimInfo, calculationOption);

                this.CamRoundedValue = dimInfo.UnitConverter.ToRoundedMKSValue(CamValue, DecimalsRound);
            }

            
        }

        /// <summary>
        /// Adds the tolerance offsets in document units, then converts to MKS. The lower offset is
        /// added, so it acts as a signed deviation. With value 10, upper 0.2 and lower -0.1, max
        /// gives 10.2, mean 10.05 and min 9.9, each before conversion.
        /// </summary>
        private double CalcValue(ITolerance dimInfo, ToolOptionValues.ETypeOfCalculation calcuationOption)
        {
            double val = 0.0;
            //adjust to MKS values

            switch (calcuationOption)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc:
                    val = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + dimInfo.ToleranceUpper);
                    break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc:
                    // The mean is the midpoint of the two offsets: (0.2 + -0.1) / 2 = 0.05 added
                    // to the value.
                    val = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + ((dimInfo.ToleranceUpper + dimInfo.ToleranceLower) / 2));
                    break;
                case ToolOptionValues.ETypeOfCalculation.minCalc:
                    val = dimInfo.UnitConverter.MKSValueFromValue(dimInfo.Value + dimInfo.ToleranceLower);
                    break;
                case ToolOptionValues.ETypeOfCalculation.noCalc:
                    // noCalc ignores the tolerance and uses the MKS value directly.
                    val = dimInfo.MKSValue;
                    break;
            }

            return val;
        }


        #endregion

    }
}
