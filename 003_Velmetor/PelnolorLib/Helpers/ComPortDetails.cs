namespace PelnolorLib.Helpers
{
	/// <summary>A serial port: its device name ("COM4:") and what it is.</summary>
	public class ComPortDetails
	{
		private readonly string name;
		private readonly string description;

		public ComPortDetails(string name, string description)
		{
			this.name = name;
			this.description = description;
		}

		public string Name { get { return name; } }

		/// <summary>The port's driver, the last part of its driver key.</summary>
		public string Description { get { return description; } }

		public override string ToString()
		{
			return description == null || description == "" ? name : name + " " + description;
		}
	}
}
