/*
 * Sets TextVerticalAlignment to the stored VerticalAlignment on objects that implement
 * ITextVerticalAlignment. An object without that interface, or null, is ignored, so the
 * instruction can be run over any set of objects.
 */
using System.Windows;

namespace WPSMaker.View.Styling.StyleInstruction
{
	public class TextVerticalAlignmentStyleInstruction : StyleInstruction
	{
		private VerticalAlignment verticalAlignment;

		public TextVerticalAlignmentStyleInstruction(VerticalAlignment verticalAlignment)
		{
			this.verticalAlignment = verticalAlignment;
		}

		public override void StyleObject(object obj)
		{
			ITextVerticalAlignment itextVerticalAlignment = obj as ITextVerticalAlignment;
			if (itextVerticalAlignment != null)
			{
				itextVerticalAlignment.TextVerticalAlignment = verticalAlignment;
			}
		}
	}
}
