using System.Windows;

namespace WPSMaker.View.Styling.StyleInstruction
{
	/// <summary>
	/// Sets the text alignment on ITextAlignment targets; all other objects are ignored.
	/// </summary>
	public class TextAlignmentStyleInstruction : StyleInstruction
	{
		private TextAlignment textAlignment;

		public TextAlignmentStyleInstruction(TextAlignment textAlignment)
		{
			this.textAlignment = textAlignment;
		}

		public override void StyleObject(object obj)
		{
			ITextAlignment itextAlignment = obj as ITextAlignment;
			if (itextAlignment != null)
			{
				itextAlignment.TextAlignment = textAlignment;
			}
		}
	}
}
