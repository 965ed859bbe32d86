/*
 * Keeps one named layer per sheet, moves drawing elements onto it, and changes how it is shown.
 * Every public method first asks CreateLayer for the layer. CreateLayer looks the layer up by name
 * and adds it only when the sheet has none, so the layer is made on first use and reused on later
 * calls.
 */
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SolidEdge.Extensions;

namespace VALRETIA.SETool.DraftBackground.Model
{
    class LayerHelper
    {
        private string _LayerName;

        public LayerHelper(string layerName)
        {
            this._LayerName = layerName;
        }

        public string LayerName => _LayerName;

        /// <summary>
        /// Returns without any change when the text box is null or its parent is not a sheet.
        /// </summary>
        public void MoveToLayer(TextBox textBox)
        {
            Sheet seSheet = textBox?.Parent as Sheet;

            if (seSheet == null) return;

            CreateLayer(seSheet, LayerName);
            textBox.Layer = LayerName;
        }

        public void MoveToLayer(Balloon callout)
        {
            Sheet seSheet = callout?.Parent as Sheet;

            if (seSheet == null) return;

            CreateLayer(seSheet, LayerName);
            callout.Layer = LayerName;
        }

        /// <summary>
        /// The sheet comes from the block occurrence, not from the text box, and the layer is then
        /// set on the given text box.
        /// </summary>
        public void MoveToLayer(BlockOccurrence blockOcc, TextBox textBox)
        {
            Sheet seSheet = blockOcc?.Parent as Sheet;

            if (seSheet == null) return;

            CreateLayer(seSheet, LayerName);
            textBox.Layer = LayerName;
        }

        public void MoveToLayer(BlockOccurrence blockOcc, Balloon callout)
        {
            Sheet seSheet = blockOcc?.Parent as Sheet;

            if (seSheet == null) return;

            CreateLayer(seSheet, LayerName);
            callout.Layer = LayerName;
        }

        public void HideLayer(Sheet seSheet)
        {
            // Hiding and showing apply within the context of the given sheet, and the layer is
            // created first if it is missing.
            CreateLayer(seSheet, LayerName).HideInContext(seSheet);
        }

        public void ShowLayer(Sheet seSheet)
        {
            CreateLayer(seSheet,LayerName).ShowInContext(seSheet);
        }

        public void LayerLocatable(Sheet seSheet, bool locatable)
        {
            CreateLayer(seSheet, LayerName).Locatable = locatable;
            
        }

        /// <summary>
        /// Looking up the name before adding keeps a single layer per name on the sheet.
        /// </summary>
        private Layer CreateLayer(Sheet seSheet, string layerName)
        {
            Layer layer = seSheet.Layers.LookupByName(layerName);

            if (layer == null)
            {
                layer = seSheet.Layers.Add(layerName);
            }

            return layer;
        }
       
        
    }
}
