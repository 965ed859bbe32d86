// The language layers of a draft sheet, their language names, the language shown, show one or all.
namespace VALRETIA.SolidEdge
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using SolidEdgeDraft_VALRETIA;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// One layer of a draft sheet. A language layer is named by its language in capitals, 2 or 3
    /// letters ("EN", "DE", "FRA"), alone or as the last part after an underscore ("Text_EN",
    /// "Notes_DE"); every other layer ("Default", "Frame") is shared by all languages.
    /// </summary>
    public class MyDraftLayer
    {
        private static readonly Regex LanguagePattern = new Regex("^((?<base>.+)_)?(?<lang>[A-Z]{2,3})$");

        /// <summary>For SE_Layers (new T()); Init sets the layer.</summary>
        public MyDraftLayer() { }

        public MyDraftLayer(Layer layer) { Init(layer); }

        public virtual void Init(Layer layer)
        {
            SELayer = layer;
            Name = layer.Name ?? "";
            Match m = LanguagePattern.Match(Name);
            LanguageName = m.Success ? m.Groups["lang"].Value : "";
            BaseName = m.Success && m.Groups["base"].Success ? m.Groups["base"].Value : (m.Success ? "" : Name);
        }

        public Layer SELayer { get; private set; }
        public string Name { get; private set; }
        /// <summary>Name without the language part ("Text" for "Text_EN").</summary>
        public string BaseName { get; private set; }
        /// <summary>Language of the layer ("EN" for "Text_EN"); "" for a shared layer.</summary>
        public string LanguageName { get; private set; }
        public bool IsLanguageLayer { get { return LanguageName.Length > 0; } }

        public bool Show
        {
            get { return SELayer.Show; }
            set { if (SELayer.Show != value) SELayer.Show = value; }
        }

        public override string ToString() { return Name; }
    }

    /// <summary>
    /// The layers of one draft sheet, read when created, with the languages their names carry.
    /// </summary>
    public class SE_Layers<T> where T : MyDraftLayer, new()
    {
        private readonly List<T> _Layers = new List<T>();
        private readonly List<string> _LanguageNames = new List<string>();

        public SE_Layers(Sheet sheet)
        {
            foreach (T layer in ReadLayers(sheet))
            {
                _Layers.Add(layer);
                if (layer.IsLanguageLayer && !_LanguageNames.Exists(n => string.Equals(n, layer.LanguageName, StringComparison.OrdinalIgnoreCase)))
                    _LanguageNames.Add(layer.LanguageName);
            }
            _LanguageNames.Sort(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>All layers of the sheet, in the sheet's order.</summary>
        public List<T> Layers { get { return _Layers; } }

        /// <summary>The languages found on the sheet, sorted, each once.</summary>
        public List<string> LanguageNames { get { return _LanguageNames; } }

        /// <summary>
        /// Index in LanguageNames of the one language whose layers alone are shown; LanguageNames.Count
        /// ("all languages") when the layers of several or of no language are shown.
        /// </summary>
        public int ActiveLanguageNameIndex
        {
            get
            {
                int found = -1;
                for (int i = 0; i < _LanguageNames.Count; i++)
                {
                    bool anyShown = _Layers.Exists(l => IsOf(l, _LanguageNames[i]) && l.Show);
                    if (!anyShown) continue;
                    if (found >= 0) return _LanguageNames.Count;
                    found = i;
                }
                return found >= 0 ? found : _LanguageNames.Count;
            }
        }

        /// <summary>
        /// Shows the layers of languageName on the sheet and hides those of the other languages; with
        /// allLanguages the layers of every language are shown. Shared layers are not touched.
        /// The layers are read from the given sheet.
        /// </summary>
        public void ShowLanguage(Sheet sheet, string languageName, bool allLanguages)
        {
            foreach (T layer in ReadLayers(sheet))
            {
                if (!layer.IsLanguageLayer) continue;
                layer.Show = allLanguages || IsOf(layer, languageName);
            }
        }

        private static bool IsOf(MyDraftLayer layer, string languageName)
        {
            return layer.IsLanguageLayer && string.Equals(layer.LanguageName, languageName, StringComparison.OrdinalIgnoreCase);
        }

        private static IEnumerable<T> ReadLayers(Sheet sheet)
        {
            if (sheet == null || sheet.Layers == null) yield break;
            foreach (object o in sheet.Layers)
            {
                Layer seLayer = o as Layer;
                if (seLayer == null) continue;
                T layer = new T();
                layer.Init(seLayer);
                yield return layer;
            }
        }
    }
}
