using System;

namespace Obmevel.ReportWriter.Extensions {
	
	using Report;
	
	/// <summary>
	/// Creates TextOnCircle extensions for a report; the host registers it under the same id it
	/// is given here (Report.RegisterExtensionFactory), so saved frames name it as their FactoryId.
	/// </summary>
	public class TextOnCircleFactory : IExtensionFactory {
		
		private String _id;
		
		public TextOnCircleFactory(String id) {
			_id = id;
		}
		
		public IExtension CreateExtension(String id) {
			return new TextOnCircle(_id, id);
		}
		
	}
}
