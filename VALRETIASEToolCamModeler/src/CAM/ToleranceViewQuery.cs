using System.Collections.Generic;
using System.Linq;
using VALRETIA.SETool.CamModeler.CAM;

namespace VALRETIA.SETool.CamModeler.CAM
{
    /// <summary>
    /// LINQ queries to find various tolerance data
    /// </summary>
    internal class ToleranceViewQuery
    {       
        /// <summary>
        /// Returns the number of cam elements that are cam enabled
        /// </summary>
        /// <param name="toleranceViews"></param>
        public static int GetCamEnabledCount(Dictionary<string, ToleranceView> toleranceViews)
        {
            // Counts every view whose IsCamUsable is true, whether selected or not; an empty
            // dictionary gives 0.
            return toleranceViews.Values.Where(kv => kv.IsCamUsable).Count();
        }

        /// <summary>
        /// Returns the number of cam elements that are selected
        /// </summary>
        /// <param name="toleranceViews"></param>
        /// <returns></returns>
        public static int GetCamSelectedCount(Dictionary<string, ToleranceView> toleranceViews)
        {
            // Counts selected views only, so this can include views that are not cam usable and
            // can exceed the enabled count.
            return toleranceViews.Values.Where(kv => kv.IsSelected).Count();
        }


        /// <summary>
        /// Returns true if there exists two types of calculated cam values for selected elements.
        /// </summary>
        /// <param name="toleranceViews"></param>
        /// <returns></returns>
        public static bool FindIfDifferentCalcTypesExist(Dictionary<string, ToleranceView> toleranceViews)
        {
            bool hasFoundFirstCalcType = false;
            ToolOptionValues.ETypeOfCalculation typeFoundFirst = ToolOptionValues.ETypeOfCalculation.noCalc;

            // Only views that are both usable and selected take part; with none of them the method
            // returns false.
            foreach (ToleranceView toleranceView in toleranceViews.Values)
            {
                if (toleranceView.IsCamUsable && toleranceView.IsSelected)
                {
                    if (!hasFoundFirstCalcType)
                    {
                        hasFoundFirstCalcType = true;
                        // The first qualifying view sets the reference type, so the check below
                        // cannot fire for it.
                        typeFoundFirst = toleranceView.CalculationOption;
                    }

                    // Any later qualifying view with another calculation option ends the scan
                    // early, e.g. maxCalc then minCalc returns true.
                    if (toleranceView.CalculationOption != typeFoundFirst)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
