/*
 * Builds an editor for a Metal or Gas parameter that offers a button, and the button opens a modal
 * dialog for editing that parameter. The parameter type decides which dialog opens, and for metals
 * NativeName decides as well; each dialog receives its own part of DocumentSettings. Parameters of
 * any other type get no button.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Domain;
using WPSMaker.ViewModel;
using WPSMaker.View.Dialogs;

namespace WPSMaker.View.Editor
{
	public partial class ParameterVMMetalGasEditorUC : EditorBaseUC
	{
		public string OldValue;

		public ParameterVMMetalGasEditorUC(FrameworkElement parent, ParameterVM parameterVM, WeldingProcessVM weldingProcessVM, DocumentSettings documentSettings)
			: base(parent)
		{
			InitializeComponent();

			if (parameterVM.TypeEquals("Metal"))
			{
				Button btn = (Button)Resources["ExtEditorBtn"];
				// Only the two base metal names open BaseMetalDialog; any other Metal parameter is
				// handled as filler metal and also receives the welding process.
				if (parameterVM.NativeName == "BaseMetal1" || parameterVM.NativeName == "BaseMetal2")
				{
					btn.Click += (s, e) =>
					{
						BaseMetalDialog dialog = new BaseMetalDialog(parameterVM, documentSettings.BaseMetalDialog);
						// The first open application window owns the dialog, so the dialog stays
						// above that window while ShowDialog blocks.
						dialog.Owner = Application.Current.Windows[0];
						dialog.ShowDialog();
					};
				}
				else
				{
					btn.Click += (s, e) =>
					{
						FillerMetalDialog dialog = new FillerMetalDialog(parameterVM, weldingProcessVM, documentSettings.FillerMetalDialog);
						dialog.Owner = Application.Current.Windows[0];
						dialog.ShowDialog();
					};
				}
				Root.Children.Add(btn);
			}
			else if (parameterVM.TypeEquals("Gas"))
			{
				Button btn = (Button)Resources["ExtEditorBtn"];

				btn.Click += (s, e) =>
				{
					GasDialog dialog = new GasDialog(parameterVM, weldingProcessVM, documentSettings.GasDialog, null);
					dialog.Owner = Application.Current.Windows[0];
					dialog.ShowDialog();
				};

				Root.Children.Add(btn);
			}

			OldValue = parameterVM.Value;
		}

		protected override void GetFocus()
		{
			if (Root.Children.Count == 2)
			{
				Root.Children[1].Focus();
				TextBox txb = Root.Children[1] as TextBox;
				if (txb != null)
				{
					txb.CaretIndex = txb.Text.Length;
				}
			}
		}
	}
}
