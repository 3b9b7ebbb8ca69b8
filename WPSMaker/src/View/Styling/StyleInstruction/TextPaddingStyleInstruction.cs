/*
 * Applies the stored Thickness as TextPadding to objects that implement ITextPadding; StyleObject
 * skips anything else, including null.
 */
using System.Windows;

namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextPaddingStyleInstruction : StyleInstruction
	{
		private Thickness padding;

		public TextPaddingStyleInstruction(Thickness padding)
		{
			this.padding = padding;
		}

		public override void StyleObject(object obj)
		{
			ITextPadding itextPadding = obj as ITextPadding;
			if (itextPadding != null)
			{
				itextPadding.TextPadding = padding;
			}
		}
	}
}
