/*
 * Set-only interfaces, each exposing a single WPF text property such as alignment, brushes,
 * thickness, font or size. A styling routine can push a value onto any element that implements one
 * without reading it back.
 */
using global::System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using WPSMaker.View.Controller.Util;

namespace WPSMaker.View.Styling {
	/// <summary>
	/// Separate single-member interfaces let an element take only the properties it supports.
	/// </summary>
	internal interface ITextAlignment {
		TextAlignment TextAlignment { set; }
	}

	internal interface ITextBackground {
		Brush TextBackground { set; }
	}

	internal interface ITextBorderThickness {
		Thickness TextBorderThickness { set; }
	}

	internal interface ITextForeground {
		Brush TextForeground { set; }
	}

	internal interface ITextVerticalAlignment {
		VerticalAlignment TextVerticalAlignment { set; }
	}

	internal interface ITextPadding {
		Thickness TextPadding { set; }
	}

	internal interface ITextFontFamily {
		FontFamily TextFontFamily { set; }
	}

	internal interface ITextFontWeight {
		FontWeight TextFontWeight { set; }
	}

	internal interface ITextFontSize {
		double TextFontSize { set; }
	}
}
