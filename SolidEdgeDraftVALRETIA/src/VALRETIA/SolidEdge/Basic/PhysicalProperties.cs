// The physical properties (mass) of parts, sheet metal parts and assemblies.
using System;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>
    /// Each public method fetches the properties fresh through ReadPart or ReadAsm. A mass counts
    /// only when the read succeeded and the returned status is greater than 0; every other case
    /// yields 0.
    /// </summary>
    public static class PhysicalProperties
    {
        /// <summary>Status of the part's physical properties: greater than 0 when they are computed.</summary>
        public static int PartPhysicalStatus(object document)
        {
            int status; double mass;
            // The raw status is passed on whenever the read succeeded, without checking that it is
            // above 0. Only a failed read maps to 0.
            return ReadPart(document, out status, out mass) ? status : 0;
        }

        /// <summary>Mass of a part or sheet metal part in kg (0 when not computed).</summary>
        public static double GetPartMass(object document)
        {
            int status; double mass;
            // Example: a successful read with status 0 and mass 3.2 returns 0.0, because the
            // status gate fails.
            return ReadPart(document, out status, out mass) && status > 0 ? mass : 0.0;
        }

        /// <summary>True when the assembly's physical properties are computed.</summary>
        public static bool AsmPhysicalStatus(object document)
        {
            int status; double mass;
            // An object that is not an AssemblyDocument, or a read that throws, gives false.
            return ReadAsm(document, out status, out mass) && status > 0;
        }

        /// <summary>Mass of an assembly in kg (0 when not computed).</summary>
        public static double GetAsmMass(object document)
        {
            int status; double mass;
            return ReadAsm(document, out status, out mass) && status > 0 ? mass : 0.0;
        }

        /// <summary>
        /// Only PartDocument and SheetMetalDocument are accepted. Any other object, an assembly
        /// included, returns false with both outputs left at 0.
        /// </summary>
        private static bool ReadPart(object document, out int status, out double mass)
        {
            // The out values are set before any early return, so a false result always carries
            // status 0 and mass 0.
            status = 0; mass = 0;
            SolidEdgePart_VALRETIA.Models models = null;
            if (document is SolidEdgePart_VALRETIA.PartDocument) models = ((SolidEdgePart_VALRETIA.PartDocument)document).Models;
            else if (document is SolidEdgePart_VALRETIA.SheetMetalDocument) models = ((SolidEdgePart_VALRETIA.SheetMetalDocument)document).Models;
            // No models means no body to measure, so the method returns before the COM call.
            // Item(1) is then the first model, counted from 1.
            if (models == null || models.Count < 1) return false;
            try
            {
                double density, accuracy, volume, area, relAccuracy;
                object cog, cov, globalMoments, principalMoments, principalAxes, radii;
                // Of the many outputs, only status and mass are kept; the others exist only to
                // fill the call's signature.
                models.Item(1).GetPhysicalProperties(out status, out density, out accuracy, out volume, out area, out mass,
                    out cog, out cov, out globalMoments, out principalMoments, out principalAxes, out radii, out relAccuracy);
                return true;
            }
            catch (Exception) { return false; }
        }

        private static bool ReadAsm(object document, out int status, out double mass)
        {
            status = 0; mass = 0;
            var asm = document as SolidEdgeAssembly_VALRETIA.AssemblyDocument;
            if (asm == null) return false;
            try
            {
                double density, accuracy, volume, area, relAccuracy;
                object cog, cov, globalMoments, principalMoments, principalAxes, radii;
                asm.GetPhysicalProperties(out status, out density, out accuracy, out volume, out area, out mass,
                    out cog, out cov, out globalMoments, out principalMoments, out principalAxes, out radii, out relAccuracy);
                return true;
            }
            catch (Exception) { return false; }
        }
    }
}
