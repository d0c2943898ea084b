// Stand-in for the report engine the Indexer names under DataDynamics.ActiveReports: the controls a
// section holds. A plain stand-in: they draw nothing and keep the text the report gives them.
namespace DataDynamics.ActiveReports
{
	using System.ComponentModel;

	public abstract class ARControl : Component
	{
		public string Name { get; set; }
	}

	public class Label : ARControl
	{
		public string Text { get; set; }
	}

	public class TextBox : ARControl
	{
		public string Text { get; set; }
	}

	public class Line : ARControl
	{
	}
}
