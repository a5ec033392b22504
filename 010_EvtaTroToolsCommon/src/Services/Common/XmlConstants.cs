/*
 * Internal string constants naming the namespaces and elements of a configuration and workspace
 * XML format, so that call sites share the same literals.
 */
namespace EvtaTro.Tools.Common.Services.Common
{
    class XmlConstants
    {
        public const string EmptyNamespace = "";
        public const string ProTraderNamespace = "http://www.protrader2.com";

        public const string PTConfiguration = "PTConfiguration";
        public const string language = "language";
        public const string Size = "Size";
        public const string PTWorkspace = "PTWorkspace";
        public const string accountWorkspaces = "accountWorkspaces";
        public const string Accounts = "Accounts";
        public const string styles = "styles";
    }
}
