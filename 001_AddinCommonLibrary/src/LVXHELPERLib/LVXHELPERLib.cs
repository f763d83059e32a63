#pragma warning disable 1591

namespace LVXHELPERLib {
    
    
    /// <summary>
    /// The identifier GUID and name tie this enum to the COM type library; changing either breaks
    /// type equivalence.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute("44c7339e-9dea-47c9-bdb9-790e5cb58664", "LVXHELPERLib.UILANGUAGESHORTCUT")]
    public enum UILANGUAGESHORTCUT {
        
        /// <summary>
        /// Numeric values must match the type library's definitions.
        /// </summary>
        UILANGUAGE_SHORTCUT_FALSE = 0,
        
        UILANGUAGE_SHORTCUT_TRUE = 1,
    }
    
    [System.Runtime.InteropServices.TypeIdentifierAttribute("44c7339e-9dea-47c9-bdb9-790e5cb58664", "LVXHELPERLib.UILANGUAGETYPE")]
    public enum UILANGUAGETYPE {
        
        UILANGUAGE_LANGUAGE_ONLY = 0,
        
        UILANGUAGE_LANGUAGE_FROM = 1,
        
        UILANGUAGE_LANGUAGE_TO = 2,
    }
}
#pragma warning restore 1591
