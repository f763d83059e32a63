/*
 * Declares an empty public class named VoiceInputLib with no members.
 */
using System.Windows.Forms;
using System.Speech;
using System.Speech.Recognition;


namespace VoiceInputLib
{
    public class VoiceInputLib
    {
    }
}
