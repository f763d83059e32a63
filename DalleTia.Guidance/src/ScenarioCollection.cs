using System;
using System.Collections;

namespace DalleTia.Guidance {
	/// <summary>
	/// The scenarios offered by ScenarioSelector, in the order they were added.
	/// </summary>
	public class ScenarioCollection : CollectionBase {
		public int Add(Scenario scenario) {
			return List.Add(scenario);
		}

		public Scenario this[int index] {
			get { return (Scenario)List[index]; }
		}
	}
}
