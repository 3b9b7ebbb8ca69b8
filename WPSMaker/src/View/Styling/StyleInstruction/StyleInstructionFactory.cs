using System;
using System.Windows;
using System.Windows.Media;

namespace WPSMaker.View.Styling.StyleInstruction
{
	/// <summary>
	/// Turns a style parameter of the document's style settings (its native name and the string
	/// form of its first value) into the matching style instruction.
	/// </summary>
	public static class StyleInstructionFactory
	{
		/// <summary>
		/// Numbers are read in the current culture, the culture in which the caller turned them
		/// into text. An unknown name throws ArgumentException.
		/// </summary>
		public static StyleInstruction GetStyleInstruction(string name, string value)
		{
			switch (name)
			{
				case "TextAlignment":
					return new TextAlignmentStyleInstruction((TextAlignment)Enum.Parse(typeof(TextAlignment), value));
				case "TextFontFamily":
					return new TextFontFamilyStyleInstruction(new FontFamily(value));
				case "TextFontSize":
					return new TextFontSizeStyleInstruction(double.Parse(value));
				case "TextFontWeight":
					return new TextFontWeightStyleInstruction((FontWeight)new FontWeightConverter().ConvertFromInvariantString(value));
				case "TextForeground":
					return new TextForegroundStyleInstruction((Brush)new BrushConverter().ConvertFromInvariantString(value));
				case "TextPadding":
					// A single number pads all four sides alike, e.g. "2" gives 2 on each side.
					return new TextPaddingStyleInstruction(new Thickness(double.Parse(value)));
				case "TextVerticalAlignment":
					return new TextVerticalAlignmentStyleInstruction((VerticalAlignment)Enum.Parse(typeof(VerticalAlignment), value));
				default:
					throw new ArgumentException("No style instruction for the style parameter " + name, "name");
			}
		}
	}
}
