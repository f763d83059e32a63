/*
 * Declares two enums with explicit numeric values: a false/true UI language shortcut setting, and
 * a UI language type of language only, from, or to.
 */
#pragma warning disable 1591

namespace LVXHELPERLib {
    
    
    public enum UILANGUAGESHORTCUT {
        
        UILANGUAGE_SHORTCUT_FALSE = 0,
        
        UILANGUAGE_SHORTCUT_TRUE = 1,
    }
    
    public enum UILANGUAGETYPE {
        
        UILANGUAGE_LANGUAGE_ONLY = 0,
        
        UILANGUAGE_LANGUAGE_FROM = 1,
        
        UILANGUAGE_LANGUAGE_TO = 2,
    }
}
#pragma warning restore 1591
