namespace EvtaTro.Tools.MarginCalculator.Properties {
    /// <summary>
    ///   'n Sterk getipeer hulpmiddelklas vir die soektalvoorwerpe ens.
    /// </summary>
    // Hierdie klas is outomaties gegenereer deur StronglyTypedResourceBuilder
    // klas deur 'n hulpmiddel soos ResGen of Visual Studio gegenereer.
    // Om 'n lid by te voeg of te verwyder, wysig u .ResX-lêer en voer dan ResGen
    // weer met die /str-opsie uit, of u kan u VS-projek herbou.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Gee die gekaste ResourceManager-instansie wat deur hierdie klas gebruik word.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("EvtaTro.Tools.MarginCalculator.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Stel die huidige draad se CurrentUICulture-eienskap vir alle
        ///   hulpbron-opsoeke deur gebruik te maak van hierdie sterk getipeerde hulpbronklas kaart.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
    }
}
