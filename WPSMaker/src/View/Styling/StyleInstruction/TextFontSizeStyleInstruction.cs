/*
 * Applies the stored font size to any object that implements ITextFontSize; StyleObject ignores
 * every other object, including null.
 */
namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextFontSizeStyleInstruction : StyleInstruction
	{
		private double fontSize;

		public TextFontSizeStyleInstruction(double fontSize)
		{
			this.fontSize = fontSize;
		}

		public override void StyleObject(object obj)
		{
			ITextFontSize itextFontSize = obj as ITextFontSize;
			if (itextFontSize != null)
			{
				itextFontSize.TextFontSize = fontSize;
			}
		}
	}
}
