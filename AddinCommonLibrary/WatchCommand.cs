/*
 * Defines two watch commands: TRANSLATE as zero and LOOKUP as one.
 */
namespace AddinCommonLibrary
{
    public enum WATCHCOMMAND
    {
        TRANSLATE = 0,
        LOOKUP
    }
}
