/*
 * Applies the stored font family to any object that implements ITextFontFamily. StyleObject leaves
 * other objects unchanged, so mixed objects can share one instruction.
 */
using System.Windows.Media;

namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextFontFamilyStyleInstruction : StyleInstruction
	{
		private FontFamily fontFamily;

		public TextFontFamilyStyleInstruction(FontFamily fontFamily)
		{
			this.fontFamily = fontFamily;
		}

		public override void StyleObject(object obj)
		{
			ITextFontFamily itextFontFamily = obj as ITextFontFamily;
			if (itextFontFamily != null)
			{
				itextFontFamily.TextFontFamily = fontFamily;
			}
		}
	}
}
