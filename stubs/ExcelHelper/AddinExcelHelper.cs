// Stand-in for ExcelHelper.AddinExcelHelper, the add-ins' reader of the text under the pointer:
// GetTouchWord(command, x, y) gives the sentence (command 0) or the word (command 1) under the screen
// point, read from this process's text controls through the touch library stand-in.
namespace ExcelHelper
{
	public class AddinExcelHelper
	{
		public string GetTouchWord(int command, int x, int y)
		{
			int rectX, rectY, rectWidth, rectHeight;
			string word, lastWord, sentence;
			new LOGICALTECHTOUCHLIBLib.LogicalTechTouchLib().GetText(null, null, x, y,
				out rectX, out rectY, out rectWidth, out rectHeight, out word, out lastWord, out sentence);
			return command == 1 ? word : sentence;
		}
	}
}
