/*
 * Imports one layer's legacy values into the parameter groups of a WeldingProcess, with one public
 * method per group. Each method builds a setter for a single named group over a list copy of
 * wp.ParameterGroups. The setter maps domain parameter names to keys of the shared
 * legacyParameters dictionary, which the caller supplies. This class also edits that dictionary:
 * the gas methods join several gas keys into one string, and Stromart is cut to its first token
 * before the setters read it. The setters log and skip a field that fails. Direct dictionary reads
 * in this class, such as the gas keys, throw KeyNotFoundException to the caller when a key is
 * absent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util
{
    public class ParameterGroupImporter
    {
        private int layerNr;

        /// <summary>
        /// Held by reference, not copied. The rewrites of "Stromart", "Plasmagas", "Formiergas" and
        /// "Schutzgas" below are therefore visible to the caller and to any later import that uses
        /// the same dictionary.
        /// </summary>
        private Dictionary<string, string> legacyParameters;

        private System.IO.StreamWriter logging;

        private WeldingProcess wp;

        /// <summary>
        /// Takes the process whose groups receive the values; the layer number is used only in log
        /// labels.
        /// </summary>
        public ParameterGroupImporter(WeldingProcess wp, Dictionary<string, string> legacyParameters, System.IO.StreamWriter logging, int layerNr)
        {
            this.wp = wp;
            this.legacyParameters = legacyParameters;
            this.logging = logging;
            this.layerNr = layerNr;
        }

        public void ImportDryingPGParameters()
        {
            // ToList copies the current group sequence into a list for the setter. The group name
            // "Drying" selects which group the setter looks up and writes into.
            ParameterGroupParameterSetter dryingSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "Drying",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", Drying"
                            );

            dryingSetter.SetParameter("FluxDryingTime", "Trockenzeit");
            dryingSetter.SetParameter("FluxDryingTemperature", "Trockentemperatur");
        }

        public void ImportElectricalParametersPGParameters()
        {
            ParameterGroupParameterSetter electricalParametersSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "ElectricalParameters",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", ElectricalParameters"
                            );

            // Only the first space-separated token of Stromart is kept, e.g. "A B" becomes "A".
            // Split always returns at least one element, so FirstOrDefault does not yield null
            // here. A missing key throws KeyNotFoundException before any field is set. Repeating
            // the cut gives the same result, so the manual electrical import can apply it again to
            // the same dictionary.
            legacyParameters["Stromart"] = legacyParameters["Stromart"].Split(' ').FirstOrDefault();
            electricalParametersSetter.SetParameter("CurrentPolarity", "Stromart");
            electricalParametersSetter.SetParameter("WeldingCurrent", "Strom");
            electricalParametersSetter.SetParameter("WeldingVoltage", "Spannung");
            electricalParametersSetter.SetParameter("TravelSpeed", "Geschwindigkeit");
            electricalParametersSetter.SetParameter("WireFeedSpeed", "Drahtvorschub");
        }

        public void ImportFillerMetalPGParameters()
        {
            ParameterGroupParameterSetter fillerMetalSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "FillerMetal",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", FillerMetal"
                            );

            fillerMetalSetter.SetParameter("Diameter", "Schweisszusatz_Durchmesser");
            fillerMetalSetter.SetParameter("FillerMetal", "Schweisszusatz_Typ");
            fillerMetalSetter.SetParameter("Brandname", "Schweisszusatz_Marke");
            fillerMetalSetter.SetParameter("Manufacturer", "Schweisszusatz_Hersteller");
        }

        public void ImportGasWeldingPGParameters()
        {
            // Uses the label-resetting setter variant, as the MSG pulse group does; every other
            // group here uses the plain setter.
            LabelResetingParameterGroupParameterSetter gasWeldingSetter = new LabelResetingParameterGroupParameterSetter(
                               wp.ParameterGroups.ToList(),
                               "GasWelding",
                               legacyParameters,
                               logging,
                               "Layer " + layerNr + ", GasWelding"
                           );

            gasWeldingSetter.SetParameter("OxygenPressure", "Sauerstoffdruck");
            gasWeldingSetter.SetParameter("FuelGasPressure", "Azetylendruck");
            gasWeldingSetter.SetParameter("TorchInsert", "Brennereinsatz");
            gasWeldingSetter.SetParameter("WeldingDirection", "Schweissrichtung");
        }

        public void ImportGMAWPGParameters()
        {
            ParameterGroupParameterSetter gmawParametersSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "GMAWParameters",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", GMAWParameters"
                            );

            // In this group SAWTipToWorkDistance reads "Kontaktrohrabstand_UP". The SAWFlux group
            // reads the same parameter name from "Kontaktrohrabstand" and writes it into its own
            // group.
            gmawParametersSetter.SetParameter("DropletTransfer", "Werkstoffuebergang");
            gmawParametersSetter.SetParameter("DiameterOfGasNozzle", "Duesendurchmesser_MIG");
            gmawParametersSetter.SetParameter("SAWTipToWorkDistance", "Kontaktrohrabstand_UP");
        }

        public void ImportManualElectricalParametersPGParameters()
        {
            ParameterGroupParameterSetter manualElectricalParametersSetter = new ParameterGroupParameterSetter(
                               wp.ParameterGroups.ToList(),
                               "ManualElectricalParameters",
                               legacyParameters,
                               logging,
                               "Layer " + layerNr + ", ManualElectricalParameters"
                           );

            // Same first-token cut as in the electrical group.
            legacyParameters["Stromart"] = legacyParameters["Stromart"].Split(' ').FirstOrDefault();
            manualElectricalParametersSetter.SetParameter("CurrentPolarity", "Stromart");
            manualElectricalParametersSetter.SetParameter("WeldingCurrent", "Strom");
            manualElectricalParametersSetter.SetParameter("WeldingVoltage", "Spannung");
            // TravelSpeed is never set for this group, and this warning is written on every call
            // whatever the legacy data holds.
            logging.WriteLine("WARNING: Layer " + layerNr + ", ManualElectricalParameters Cannot Import TravelSpeed in this Version (Has been replaced by RunoutLength and BurnoffTime). Using default values");
            manualElectricalParametersSetter.SetParameter("WireFeedSpeed", "Drahtvorschub");
        }

        public void ImportMSGPulseParametersPGParameters()
        {
            // Label-resetting variant, as for the gas-welding group. Below, parameter 1 pairs with
            // legacy element 4, 2 with 3, 3 with 2 and 4 with 1.
            LabelResetingParameterGroupParameterSetter msgPulseSetter = new LabelResetingParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "MSGPulseParameters",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", MSGPulseParameters"
                            );

            //Confusing, intentional reverse.
            msgPulseSetter.SetParameter("MSGPulseParameter1", "Impulszusatzparameter_4");
            msgPulseSetter.SetParameter("MSGPulseParameter2", "Impulszusatzparameter_3");
            msgPulseSetter.SetParameter("MSGPulseParameter3", "Impulszusatzparameter_2");
            msgPulseSetter.SetParameter("MSGPulseParameter4", "Impulszusatzparameter_1");
        }

        public void ImportPlasmaGasPGParameters()
        {
            ParameterGroupParameterSetter plasmaSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "PlasmaGas",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", PlasmaGas"
                            );

            // Builds the gas text: the free-text "Plasmagas" entry comes first, then each
            // percentage entry with its gas symbol appended, skipping blank ones. If any of these
            // seven keys is missing, KeyNotFoundException escapes this method and no PlasmaGas
            // field is set.
            List<string> plasmaGases = new List<string>();
            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas"]);
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_Ar"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_Ar"] + "Ar");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_CO2"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_CO2"] + "CO2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_O2"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_O2"] + "O2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_H2"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_H2"] + "H2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_N2"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_N2"] + "N2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Plasmagas_He"]))
            {
                plasmaGases.Add(legacyParameters["Plasmagas_He"] + "He");
            }

            // Joins the items with ", " between them. Example: Plasmagas empty, Plasmagas_Ar "95"
            // and Plasmagas_H2 "5" give "95Ar, 5H2". If all seven are blank, the result is an
            // empty string.
            StringBuilder sb = new StringBuilder();
            for (var i = 0; i < plasmaGases.Count; i++)
            {
                if (i > 0) {
                    sb.Append(", ");
                }

                sb.Append(plasmaGases[i]);
            }

            // The joined text replaces the original entry so the setter can read it under
            // "Plasmagas". A second call on the same dictionary would start from this joined text
            // and append the percentage parts again.
            legacyParameters["Plasmagas"] = sb.ToString();

            plasmaSetter.SetParameter("PlasmaGas", "Plasmagas");
            plasmaSetter.SetParameter("PlasmaGasFlowRate", "Plasmagasmenge");
            plasmaSetter.SetParameter("SizeOfPlasmaGasNozzle", "Plasmagasduesengroesse");
        }

        public void ImportPulseParametersPGParameters()
        {
            ParameterGroupParameterSetter pulseParametersSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "PulseParameters",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", PulseParameters"
                            );

            // The setter catches each field on its own, so one missing key is logged and the other
            // three fields are still tried.
            pulseParametersSetter.SetParameter("PulseCurrentI2", "Imuplsstrom_I2");
            pulseParametersSetter.SetParameter("PulseWidthI1", "Pulsdauer_I1");
            pulseParametersSetter.SetParameter("PulseWidthI2", "Pulsdauer_I2");
            pulseParametersSetter.SetParameter("PulseFrequency", "Pulsfrequenz");
        }

        public void ImportPurgingGasPGParameters()
        {
            // The group is imported only when Formiergas_Ja is exactly "1". Any other value leaves
            // the group untouched and logs nothing, and a missing Formiergas_Ja key throws
            // KeyNotFoundException.
            if (legacyParameters["Formiergas_Ja"] == "1")
            {
                ParameterGroupParameterSetter purgingGasSetter = new ParameterGroupParameterSetter(
                                    wp.ParameterGroups.ToList(),
                                    "PurgingGas",
                                    legacyParameters,
                                    logging,
                                    "Layer " + layerNr + ", PurgingGas"
                                );

                // Same assembly as for plasma gas: free text first, then the Ar, CO2, O2, H2, N2
                // and He percentages with their symbols, blanks skipped. For example,
                // Formiergas_Ar "90" and Formiergas_H2 "10" give "90Ar, 10H2".
                List<string> purgingGases = new List<string>();

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas"]);
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_Ar"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_Ar"] + "Ar");
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_CO2"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_CO2"] + "CO2");
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_O2"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_O2"] + "O2");
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_H2"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_H2"] + "H2");
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_N2"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_N2"] + "N2");
                }

                if (!string.IsNullOrWhiteSpace(legacyParameters["Formiergas_He"]))
                {
                    purgingGases.Add(legacyParameters["Formiergas_He"] + "He");
                }

                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < purgingGases.Count; i++)
                {
                    if (i > 0) {
                        sb.Append(", ");
                    }

                    sb.Append(purgingGases[i]);
                }

                // Overwrites the source entry, so a second call on the same dictionary would
                // append the parts to the already joined text.
                legacyParameters["Formiergas"] = sb.ToString();

                purgingGasSetter.SetParameter("PurgingGas", "Formiergas");
                purgingGasSetter.SetParameter("GasFlow", "Formiergas_Menge");
                purgingGasSetter.SetParameter("PreflowTime", "Formiergas_Vor");
                purgingGasSetter.SetParameter("PostflowTime", "Formiergas_Nach");
            }
        }

        public void ImportSAWFluxPGParameters()
        {
            ParameterGroupParameterSetter sawFluxSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "SAWFlux",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", SAWFlux"
                            );

            sawFluxSetter.SetParameter("SAWTipToWorkDistance", "Kontaktrohrabstand");
            sawFluxSetter.SetParameter("FluxType", "Schweisspulver_Typ");
            sawFluxSetter.SetParameter("FluxManufacturer", "Schweisspulver_Hersteller");
            sawFluxSetter.SetParameter("FluxTradename", "Schweisspulver_Marke");
        }

        public void ImportShieldingGasPGParameters()
        {
            ParameterGroupParameterSetter shieldingGasSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "ShieldingGas",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", ShieldingGas"
                            );

            // Same assembly as for the other gases. All seven Schutzgas keys must exist, or
            // KeyNotFoundException escapes before any shielding-gas field is set. Example:
            // Schutzgas "X" and Schutzgas_CO2 "18", with the rest blank, give "X, 18CO2".
            List<string> shieldingGases = new List<string>();

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas"]);
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_Ar"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_Ar"] + "Ar");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_CO2"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_CO2"] + "CO2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_O2"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_O2"] + "O2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_H2"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_H2"] + "H2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_N2"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_N2"] + "N2");
            }

            if (!string.IsNullOrWhiteSpace(legacyParameters["Schutzgas_He"]))
            {
                shieldingGases.Add(legacyParameters["Schutzgas_He"] + "He");
            }

            StringBuilder sb = new StringBuilder();
            for (var i = 0; i < shieldingGases.Count; i++)
            {
                if (i > 0) {
                    sb.Append(", ");
                }

                sb.Append(shieldingGases[i]);
            }

            // The joined text replaces "Schutzgas" in the shared dictionary, and the setter below
            // reads it from there.
            legacyParameters["Schutzgas"] = sb.ToString();

            shieldingGasSetter.SetParameter("ShieldingGas", "Schutzgas");
            shieldingGasSetter.SetParameter("GasFlow", "Schutzgas_Menge");
            shieldingGasSetter.SetParameter("PreflowTime", "Schutzgas_Vor");
            shieldingGasSetter.SetParameter("PostflowTime", "Schutzgas_Nach");
        }

        public void ImportTungstenElectrodePGParameters()
        {
            ParameterGroupParameterSetter tungestenElectrodeSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "TungstenElectrode",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", TungstenElectrode"
            );

            // There is no pre-processing in this group: each field reads its legacy key directly
            // through the setter, so a missing key is only logged.
            tungestenElectrodeSetter.SetParameter("ElectrodeDiameter", "Wolframelektrodendurchmesser");
            tungestenElectrodeSetter.SetParameter("TypeOfTungstenElectrode", "Wolframelektrodentyp");
            tungestenElectrodeSetter.SetParameter("DiameterOfGasNozzle", "Gasduesendurchmesser");
        }

        public void ImportWIGPlasmaCurrentProcessPGParameters()
        {
            ParameterGroupParameterSetter WIGPlasmaCurrentProcessSetter = new ParameterGroupParameterSetter(
                                wp.ParameterGroups.ToList(),
                                "WIGPlasmaCurrentProcess",
                                legacyParameters,
                                logging,
                                "Layer " + layerNr + ", WIGPlasmaCurrentProcess"
            );

            // A failed field here logs a line tagged "Layer n, WIGPlasmaCurrentProcess" and does
            // not stop the remaining three.
            WIGPlasmaCurrentProcessSetter.SetParameter("StartCurrent", "Startstrom");
            WIGPlasmaCurrentProcessSetter.SetParameter("Upslope", "Stromanstieg");
            WIGPlasmaCurrentProcessSetter.SetParameter("Downslope", "Stromabstieg");
            WIGPlasmaCurrentProcessSetter.SetParameter("EndCurrent", "Endstrom");
        }
    }
}
