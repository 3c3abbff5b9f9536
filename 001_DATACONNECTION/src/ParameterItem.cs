/*
 * Pairs a parameter definition with its current value, which starts as null. Clone copies the
 * definition through its own Clone and carries the value over.
 */
namespace DATACONNECTION
{
	/// <summary>
	/// A parameter item
	/// </summary>
	public class ParameterItem
	{
		protected ParameterDefinition definition_;
		public ParameterDefinition definition
		{
			get { return definition_; }
		}
		
		public string value { get; set; }
		
		public ParameterItem(ParameterDefinition definition) {
			this.definition_ = definition;
			value = null;
		}
		
		public ParameterItem Clone() {
			ParameterItem clone = new ParameterItem (definition_.Clone());
			clone.value = value;
			return clone;
		}
	}
}
