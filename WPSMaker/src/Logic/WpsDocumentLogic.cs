/*
 * Document-level entry points. Layer and electrode changes are delegated to LayerLogic and
 * followed by Rebuild on the given IWpsDocumentActions, while pass changes go to PassLogic with no
 * rebuild. The code also computes heat input ranges from a welding process's parameters and
 * creates documents from a template file or from defaults. It loads and saves documents as
 * packages whose parts sit under "content/", upgrades older document versions on load, numbers new
 * documents from user settings, and copies page layout between the model and
 * System.Drawing.Printing.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using System.IO.Packaging;
using WPSMaker.Domain;
using WPSCommon.Util;
using WPSMaker.Model;
using WPSMaker.Util;
using WPSMaker.Domain.Interface;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.Logic
{
	public static class WpsDocumentLogic
	{
		public static void AddNewElectrode(Layer layer, IWpsDocumentActions wpsDocActions)
		{
			LayerLogic.AddNewElectrode(layer);
			wpsDocActions.Rebuild();
		}

		public static Layer AddNewLayer(WpsDocument wpsDocument, IWpsDocumentActions wpsDocActions, Layer copySouceLayer = null)
		{
			var layer = LayerLogic.AddNewLayer(wpsDocument, copySouceLayer);
			wpsDocActions.Rebuild();
			return layer;
		}

		public static Pass AddNewPass(WpsDocument wpsDocument)
		{
			return PassLogic.AddNewPass(wpsDocument);
		}

		/// <summary>
		/// Returns a (min, max) pair, or null when the process, the settings, the efficiency value
		/// or any needed input is missing. The efficiency is looked up by process number, and the
		/// metadata's formula text selects one of two calculations; any other formula gives null.
		/// Values are unboxed with (double), so they must be stored as boxed doubles.
		/// </summary>
		public static Tuple<double, double> CalculateHeatInput(WeldingProcess weldingProcess, ThermalEfficiencySettings thermalEfficiencySettings)
		{
			if (weldingProcess == null || thermalEfficiencySettings == null)
				return null;

			var thermalEfficiency = ModelTreeHelper.FindParameterForName(weldingProcess.Metadata.Number, thermalEfficiencySettings.ThermalEfficiencies);

			// No thermal efficiency for this process, or none set, means no result.
			if (thermalEfficiency == null ||
				thermalEfficiency.Values.Count == 0 ||
				thermalEfficiency.Values[0] == null)
				return null;

			if (weldingProcess.Metadata.HeatInputFormula == "k*U*I/(v*1000)")
			{
				#region electric calculation

				var electricalParameterGroups = ModelTreeHelper.GetAllParameterGroupsByName("ElectricalParameters", weldingProcess.ParameterGroups);

				// found records that at least one group was added. Once isvalid is false it stays
				// false for all later groups, so one incomplete group makes the whole result null.
				// vmin and vmax start at 1 and are overwritten from the first group.
				bool found = false;
				double iminSum = 0;
				double imaxSum = 0;
				double vmin = 1;
				double vmax = 1;
				bool firstgroup = true;
				bool isvalid = true;

				foreach (var electricalParameterGroup in electricalParameterGroups)
				{
					var wcparameter = ModelTreeHelper.GetParameterForName("WeldingCurrent", electricalParameterGroup.Parameters);
					if (wcparameter.Values.Count < 2 ||
						wcparameter.Values[0] == null ||
						wcparameter.Values[1] == null)
						isvalid = false;
					var wvparameter = ModelTreeHelper.GetParameterForName("WeldingVoltage", electricalParameterGroup.Parameters);
					if (wvparameter.Values.Count < 2 ||
						wvparameter.Values[0] == null ||
						wvparameter.Values[1] == null)
						isvalid = false;
					var tsparameter = ModelTreeHelper.GetParameterForName("TravelSpeed", electricalParameterGroup.Parameters);
					// Travel speed is checked and read only on the first group and then reused for
					// every later group; the speeds in later groups are ignored.
					if (firstgroup)
					{
						if (tsparameter.Values.Count < 2 ||
							tsparameter.Values[0] == null ||
							tsparameter.Values[1] == null ||
							(double)tsparameter.Values[0] == 0 ||
							(double)tsparameter.Values[1] == 0)
							isvalid = false;
					}

					if (isvalid)
					{
						found = true;
						double eta = (double)thermalEfficiency.Values[0];
						double uimin = (double)wvparameter.Values[0];
						double uimax = (double)wvparameter.Values[1];
						double iimin = (double)wcparameter.Values[0];
						double iimax = (double)wcparameter.Values[1];
						if (firstgroup)
						{
							vmin = (double)tsparameter.Values[0];
							vmax = (double)tsparameter.Values[1];
						}
						if (vmax == 0 || vmin == 0)
						{
							return null;
						}
						else
						{
							// The minimum uses the maximum speed and the maximum uses the minimum
							// speed. Each running sum is rounded to two places after every group.
							// Example with eta 0.8, 20-24 V, 100-150 A and speed 200-300: min =
							// 0.8*20*100*60/300/1000 = 0.32, and max = 0.8*24*150*60/200/1000 =
							// 0.864, rounded to 0.86. A second identical group brings the pair to
							// 0.64 and 1.72.
							iminSum += eta * uimin * iimin * 60 / vmax / 1000;
							imaxSum += eta * uimax * iimax * 60 / vmin / 1000;
							iminSum = Math.Round(iminSum, 2);
							imaxSum = Math.Round(imaxSum, 2);
						}
					}
					firstgroup = false;
				}

				// With no valid group, or any incomplete group, the code falls through and returns null.
				if (found && isvalid)
				{
					return new Tuple<double, double>(iminSum, imaxSum);
				}

				#endregion
			}
			else if (weldingProcess.Metadata.HeatInputFormula == "k*U*I*t/(S*1000)")
			{
				#region mechanical calculation

				// Uses the single ManualElectricalParameters group. Welding current, voltage,
				// runout length and burnoff time must each hold a non-null min and max.
				var managedElectricalParameterGroup = ModelTreeHelper.GetParameterGroupByName("ManualElectricalParameters", weldingProcess.ParameterGroups);
				bool isvalid = true;

				var wcparameter = ModelTreeHelper.GetParameterForName("WeldingCurrent", managedElectricalParameterGroup.Parameters);
				if (wcparameter.Values.Count < 2 ||
					wcparameter.Values[0] == null ||
					wcparameter.Values[1] == null)
					isvalid = false;
				var wvparameter = ModelTreeHelper.GetParameterForName("WeldingVoltage", managedElectricalParameterGroup.Parameters);
				if (wvparameter.Values.Count < 2 ||
					wvparameter.Values[0] == null ||
					wvparameter.Values[1] == null)
					isvalid = false;
				var roparameter = ModelTreeHelper.GetParameterForName("RunoutLength", managedElectricalParameterGroup.Parameters);
				if (roparameter.Values.Count < 2 ||
					roparameter.Values[0] == null ||
					roparameter.Values[1] == null)
					isvalid = false;
				var btparameter = ModelTreeHelper.GetParameterForName("BurnoffTime", managedElectricalParameterGroup.Parameters);
				if (btparameter.Values.Count < 2 ||
					btparameter.Values[0] == null ||
					btparameter.Values[1] == null)
					isvalid = false;
				if (isvalid)
				{
					double eta = (double)thermalEfficiency.Values[0];
					double uimin = (double)wvparameter.Values[0];
					double uimax = (double)wvparameter.Values[1];
					double iimin = (double)wcparameter.Values[0];
					double iimax = (double)wcparameter.Values[1];
					double romin = (double)roparameter.Values[0];
					double romax = (double)roparameter.Values[1];
					double btmin = (double)btparameter.Values[0];
					double btmax = (double)btparameter.Values[1];

					if (romax == 0 || romin == 0)
					{
						return null;
					}
					else
					{
						// Runout length is divided by 10 and swapped as the speed is above: the
						// minimum uses the longest runout and the maximum the shortest. Example
						// with eta 0.8, 20-24 V, 100-150 A, burnoff 10-12 and runout 200-250: min
						// = 0.8*20*100*10/25/1000 = 0.64, and max = 0.8*24*150*12/20/1000 = 1.728,
						// rounded to 1.73.
						double iminSum = eta * uimin * iimin * btmin / (romax / 10) / 1000;
						double imaxSum = eta * uimax * iimax * btmax / (romin / 10) / 1000;
						iminSum = Math.Round(iminSum, 2);
						imaxSum = Math.Round(imaxSum, 2);
						return new Tuple<double, double>(iminSum, imaxSum);
					}
				}
				return null;

				#endregion
			}

			return null;
		}

		/// <summary>
		/// When the user template file exists, it is loaded and default values are applied. If
		/// loading throws, the error is shown and a fresh document with one layer is returned; the
		/// same fresh document is returned when there is no template.
		/// </summary>
		public static WpsDocument CreateFromTemplate()
		{
			string filePath = ResourceValues.DocumentTemplates.USER_FILE_PATH;
			if (File.Exists(filePath))
			{
				try
				{
					var wpsDocument = Load(filePath);
					wpsDocument.SetDefaultValues();
					return wpsDocument;
				}
				catch (Exception ex)
				{
					ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheTemplateFile", ex, true);
				}
			}

			return CreateNew(addNewLayer: true);
		}

		/// <summary>
		/// The document itself is passed as the IWpsDocumentActions, so it is rebuilt at the end of
		/// the page layout step. The layer is added directly through LayerLogic, so no further
		/// rebuild follows.
		/// </summary>
		public static WpsDocument CreateNew(bool addNewLayer = false)
		{
			var wpsDocument = new WpsDocument();

			wpsDocument.CreateNew();
			wpsDocument.SetDefaultValues();

			SetPageLayoutSettings(new PageSettings(), wpsDocument.DocumentSettings.PageLayout, wpsDocument);
			if (addNewLayer)
			{
				LayerLogic.AddNewLayer(wpsDocument);
			}

			return wpsDocument;
		}

		public static void GetPageLayoutSettings(PageSettings pageSettings, PageLayoutSettings pageLayout, PrinterSettings printerSettings)
		{
			// PaperSize becomes null when the printer has no paper with the stored name.
			pageSettings.PaperSize = GetPaperSize(pageLayout.PaperName, printerSettings);
			pageSettings.Landscape = pageLayout.Landscape;
			pageSettings.Margins = new Margins(
				pageLayout.MarginLeft,
				pageLayout.MarginRight,
				pageLayout.MarginTop,
				pageLayout.MarginBottom);
		}

		/// <summary>
		/// The package is opened read-only. The version check runs before any other part is read,
		/// so a document newer than supported throws IncompatibleWpsDocumentVersionException.
		/// UpgradeDocument runs last, after SetupMetadata, because it reads each welding process's
		/// Metadata. DXF parts are read only for drawings marked external; bitmaps are always read.
		/// </summary>
		public static WpsDocument Load(string path)
		{
			using (var package = Package.Open(path, FileMode.Open, FileAccess.Read))
			{
				var wpsDocument = PackageSerializing.PackageDeserializeWpsDocument(
					package, "content/document.xml");

				CheckWpsDocumentVersion(wpsDocument);
				wpsDocument.SetupMetadata();

				wpsDocument.HeadData.LogoBitmap = PackageSerializing.PackageDeserializeBitmap(
					package, "content/" + wpsDocument.HeadData.LogoUri);

				if (wpsDocument.JointData.JointDrawing.IsExternalJDDxf)
				{
					wpsDocument.JointData.JointDrawing.DrawingJDDxf = PackageSerializing.PackageDeserializeDxf(
						package, "content/" + wpsDocument.JointData.JointDrawing.DrawingJDDxfUri);
				}

				wpsDocument.JointData.JointDrawing.DrawingJDBmp = PackageSerializing.PackageDeserializeBitmap(
					package, "content/" + wpsDocument.JointData.JointDrawing.DrawingJDBmpUri);

				if (wpsDocument.JointData.JointDrawing.IsExternalWBDxf)
				{
					wpsDocument.JointData.JointDrawing.DrawingWBDxf = PackageSerializing.PackageDeserializeDxf(
						package, "content/" + wpsDocument.JointData.JointDrawing.DrawingWBDxfUri);
				}

				wpsDocument.JointData.JointDrawing.DrawingWBBmp = PackageSerializing.PackageDeserializeBitmap(
					package, "content/" + wpsDocument.JointData.JointDrawing.DrawingWBBmpUri);

				UpgradeDocument(wpsDocument);

				return wpsDocument;
			}
		}

		public static void RemoveLastElectrode(Layer layer, IWpsDocumentActions wpsDocActions)
		{
			LayerLogic.RemoveLastElectode(layer);
			wpsDocActions.Rebuild();
		}

		public static void RemoveLayer(WpsDocument wpsDocument, Layer layer, IWpsDocumentActions wpsDocActions)
		{
			LayerLogic.RemoveLayer(wpsDocument, layer);
			wpsDocActions.Rebuild();
		}

		public static void RemovePass(WpsDocument wpsDocument, Pass pass)
		{
			PassLogic.RemovePass(wpsDocument, pass);
		}

		public static void Save(WpsDocument wpsDocument, string path)
		{
			// FileMode.Create replaces an existing file. Part names and the external-DXF
			// conditions must match Load, or a saved document will not read back.
			using (Package package = Package.Open(path, FileMode.Create))
			{
				PackageSerializing.PackageSerializeWpsDocument(
					package, "content/document.xml", wpsDocument);

				PackageSerializing.PackageSerializeBitmap(
					package, "content/" + wpsDocument.HeadData.LogoUri, wpsDocument.HeadData.LogoBitmap);

				if (wpsDocument.JointData.JointDrawing.IsExternalJDDxf)
				{
					PackageSerializing.PackageSerializeDxf(
						package, "content/" + wpsDocument.JointData.JointDrawing.DrawingJDDxfUri,
						wpsDocument.JointData.JointDrawing.DrawingJDDxf);
				}
				PackageSerializing.PackageSerializeBitmap(
					package, "content/" + wpsDocument.JointData.JointDrawing.DrawingJDBmpUri,
					wpsDocument.JointData.JointDrawing.DrawingJDBmp);

				if (wpsDocument.JointData.JointDrawing.IsExternalWBDxf)
				{
					PackageSerializing.PackageSerializeDxf(
						package, "content/" + wpsDocument.JointData.JointDrawing.DrawingWBDxfUri,
						wpsDocument.JointData.JointDrawing.DrawingWBDxf);
				}
				PackageSerializing.PackageSerializeBitmap(
					package, "content/" + wpsDocument.JointData.JointDrawing.DrawingWBBmpUri,
					wpsDocument.JointData.JointDrawing.DrawingWBBmp);
			}
		}

		/// <summary>
		/// The counter, year, month and day are passed for the %n, %y, %m and %d placeholders of
		/// the user's format. The parameter's previous values are cleared, and the in-memory
		/// counter is then raised by one, so the next call gets the next number.
		/// </summary>
		public static void SetNewDocumentNumber(Parameter wpsNumberParameter)
		{
			var counter = UserSettingsManager.Instance.Data.DocumentIdCounter;

			wpsNumberParameter.Values.Clear();
			wpsNumberParameter.Values.Add(StringFormatter.Format(
				UserSettingsManager.Instance.Data.DocumentIdFormat,
				new Tuple<string, object>("%n", counter),
				new Tuple<string, object>("%y", DateTime.Now.Year),
				new Tuple<string, object>("%m", DateTime.Now.Month),
				new Tuple<string, object>("%d", DateTime.Now.Day)));

			UserSettingsManager.Instance.Data.DocumentIdCounter = counter + 1;
		}

		public static void SetPageLayoutSettings(PageSettings pageSettings, PageLayoutSettings pageLayout, IWpsDocumentActions wpsDocActions)
		{
			// Printer values are read only when at least one printer is installed. Otherwise fixed
			// A4 portrait values are stored so the document still has a layout. Both branches end
			// with Rebuild.
			if (PrinterSettings.InstalledPrinters.Count > 0)
			{
				pageLayout.PaperName = pageSettings.PaperSize.PaperName;
				pageLayout.Landscape = pageSettings.Landscape;
				pageLayout.MarginTop = pageSettings.Margins.Top;
				pageLayout.MarginRight = pageSettings.Margins.Right;
				pageLayout.MarginBottom = pageSettings.Margins.Bottom;
				pageLayout.MarginLeft = pageSettings.Margins.Left;
				pageLayout.BoundsX = pageSettings.Bounds.X;
				pageLayout.BoundsY = pageSettings.Bounds.Y;
				pageLayout.BoundsWidth = pageSettings.Bounds.Width;
				pageLayout.BoundsHeight = pageSettings.Bounds.Height;
			}
			else
			{
				pageLayout.PaperName = "A4";
				pageLayout.Landscape = false;
				pageLayout.MarginTop = 100;
				pageLayout.MarginRight = 100;
				pageLayout.MarginBottom = 100;
				pageLayout.MarginLeft = 100;
				pageLayout.BoundsX = 0;
				pageLayout.BoundsY = 0;
				pageLayout.BoundsWidth = 827;
				pageLayout.BoundsHeight = 1169;
			}

			wpsDocActions.Rebuild();
		}

		public static void SetWeldingProcessForLayer(Layer layer, string weldingProcessNumber, IWpsDocumentActions wpsDocActions)
		{
			LayerLogic.SetWeldingProcessForLayer(layer, weldingProcessNumber);
			wpsDocActions.Rebuild();
		}

		private static void CheckWpsDocumentVersion(WpsDocument wpsDocument)
		{
			// The Version constructor throws on a string it cannot parse. The maximum must equal
			// the version UpgradeDocument ends at; a new upgrade step needs it raised, or
			// documents at the new version would be refused.
			var documentVersion = new Version(wpsDocument.Version);

			var maxSupportedVersion = new Version("2.2.0");

			if (documentVersion > maxSupportedVersion)
				throw new IncompatibleWpsDocumentVersionException(
					"Incompatible Document Version: document version is " + wpsDocument.Version +
					", but the max. supported document version is: " + maxSupportedVersion);
		}

		private static PaperSize GetPaperSize(string paperName, PrinterSettings printerSettings)
		{
			// Paper names are compared exactly and case-sensitively. The first match is returned,
			// or null when there is none.
			foreach (PaperSize ps in printerSettings.PaperSizes)
			{
				if (ps.PaperName == paperName)
				{
					return ps;
				}
			}
			return null;
		}

		private static void UpgradeDocument(WpsDocument wpsDocument)
		{
			// The steps are separate ifs in ascending order, and each sets the version the next
			// one checks. A 1.9 document therefore passes through every step up to 2.2.0, and a
			// 2.2.0 document through none.
			if (wpsDocument.Version == "1.9")
			{
				// no changes in the document model from 1.9 to 2.0
				wpsDocument.Version = "2.0.0";
			}
			if (wpsDocument.Version == "2.0.0")
			{
				foreach (var layer in wpsDocument.JointData.Layers)
				{
					var wp = layer.WeldingProcess;
					if (wp != null)
					{
						// Each layer's process gets a HeatInput parameter, filled from the
						// document's thermal efficiency settings; layers without a process are
						// skipped.
						var heatInputParameter = ParameterGeneratorHelper.CreateNewParameterFromMetadata(
							ModelTreeHelper.GetParameterMetadataForName("HeatInput", wp.Metadata.ParameterMetadatas));
						wp.Parameters.Add(heatInputParameter);

						wp.UpdateHeatInputCalculation(wpsDocument.ThermalEfficiencySettings);
					}
				}
				wpsDocument.Version = "2.1.0";
			}
			if (wpsDocument.Version == "2.1.0")
			{
				// OutsideDiameter from a min/max value pair to a single range text
				var odParameter = ModelTreeHelper.GetParameterForName("OutsideDiameter", wpsDocument.WeldData.Parameters);
				var values = odParameter.Values;
				// With two or more values, the first two become one text in the current culture,
				// for example 12.5 and 20 give "12.5 - 20". With fewer values the parameter is
				// cleared, and in both cases the unit is removed.
				if (values.Count > 1)
				{
					var odRange = string.Format("{0:0.##} - {1:0.##}", values[0], values[1]);
					odParameter.Values.Clear();
					odParameter.Values.Add(odRange);
				}
				else
				{
					odParameter.Values.Clear();
				}
				odParameter.Unit = null;

				wpsDocument.Version = "2.2.0";
			}
		}
	}
}
