/*
 * Applies the stored Brush as TextForeground to objects that implement ITextForeground. Other
 * objects and null are skipped, and every styled object receives the same Brush instance.
 */
using System.Windows.Media;

namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextForegroundStyleInstruction : StyleInstruction
	{
		private Brush textForeground;

		public TextForegroundStyleInstruction(Brush textForeground)
		{
			this.textForeground = textForeground;
		}

		public override void StyleObject(object obj)
		{
			ITextForeground itextForeground = obj as ITextForeground;
			if (itextForeground != null)
			{
				itextForeground.TextForeground = textForeground;
			}
		}
	}
}
