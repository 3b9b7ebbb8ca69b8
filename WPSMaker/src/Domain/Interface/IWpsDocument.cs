
/*
 * Read-only access to a WPS document's style, thermal efficiency and document settings, plus
 * actions to mark, rebuild and react.
 */
namespace WPSMaker.Domain.Interface {
	public interface IWpsDocumentResources {
		StyleSettings StyleSettings {
			get;
		}

		ThermalEfficiencySettings ThermalEfficiencySettings {
			get;
		}

		DocumentSettings DocumentSettings {
			get;
		}

	}

	public interface IWpsDocumentActions {
		bool InternalChanges { get; set; }
		void MakeDirty();
		void Rebuild();
		void WeldingProcessChanged();
	}
}
