/*
 * Applies the stored FontWeight to objects that implement ITextFontWeight. For any other object,
 * or for null, StyleObject changes nothing, so callers need not filter first.
 */
using System.Windows;

namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextFontWeightStyleInstruction : StyleInstruction
	{
		private FontWeight fontWeight;

		public TextFontWeightStyleInstruction(FontWeight fontWeight)
		{
			this.fontWeight = fontWeight;
		}

		public override void StyleObject(object obj)
		{
			ITextFontWeight itextFontWeight = obj as ITextFontWeight;
			if (itextFontWeight != null)
			{
				itextFontWeight.TextFontWeight = fontWeight;
			}
		}
	}
}
