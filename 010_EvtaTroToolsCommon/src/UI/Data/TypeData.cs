/*
 * Lookup item for a Types value. Its text is looked up through the language service on every read,
 * keyed by the lower-cased enum name under "tools.cbo.type.". Lookup editors see the enum value
 * itself through ILookUpEditData.Value.
 */
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class TypeData : ILookUpEditData
    {
        public const string TypeProperty = "Type";
        public const string TextProperty = "Text";

        private readonly Services.Language.ILanguageService m_LanguageService;
        private readonly Common.Data.Types m_Type;
        
        public TypeData(Services.Language.ILanguageService languageService, Common.Data.Types type)
        {
            m_LanguageService = languageService;
            m_Type = type;
        }

        public string Text
        {
            // Example: a member named AbC maps to the key tools.cbo.type.abc. ToLower() follows
            // the current culture's casing rules.
            get { return m_LanguageService.GetString("tools.cbo.type." + m_Type.ToString().ToLower()); }
        }

        public Types Type
        {
            get { return m_Type; }
        }

        object ILookUpEditData.Value
        {
            get { return m_Type; }
        }
    }
}
